' Drives a maintenance form's record toolbar: the New, Edit, Delete, Save, Undo, Browse and four
' navigation buttons forward their clicks to the owning BaseForm, and their Enabled state is
' recomputed from the form's business-object lists. Setting ParentContainer resolves the BaseForm
' into a WithEvents field, which subscribes HandleEditingStateChanged and HandleNavigated to the
' form's events. The same setter registers the toolstrip so the container initializes it on load.
' When the form later calls InitializeObject, IsDirtyChanged handlers are attached if
' AutoManageIsDirtyChangedEvent is True, and an initial editing-state pass sets every button.
' Caption, tooltip, inclusion and browse setters call SetObjectVisibility, which owns text,
' tooltips, Visible and item order, while Enabled is set only by the two state handlers.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

	''' <summary>
	''' ToolboxBitmapAttribute with a type and a name looks up the icon as an embedded resource in
	''' the assembly and namespace of IconFinder, so the bitmap must stay embedded beside that type
	''' under this exact name.
	''' </summary>
	<ToolboxBitmap(GetType(IconFinder), "Maintenance_toolstrip.bmp")> _
    Public Class MaintenanceFormToolStrip
		Inherits ThemedToolStrip
		Implements IInitOnFormLoad

#Region " Framework Constants "
		''' <summary>
		''' Shared category string for every caption, tooltip and text-key property below, so they
		''' appear together in the property grid; the inclusion, browse and behaviour properties use
		''' a separate literal category instead.
		''' </summary>
		Private Const MTTS_FRAMEWORK_CATEGORY As String = "StrataFrame: Toolstrip Customizations"
#End Region

#Region " Property Member Variables "
        ''' <summary>
        ''' Read only when handlers are attached or detached; AddIsDirtyHandlers and
        ''' RemoveIsDirtyHandlers both test it, so the same value has to hold at both times for the
        ''' subscriptions made at initialization to be undone.
        ''' </summary>
        Private _AutoManageIsDirtyChangedEvent As Boolean = False
        ''' <summary>
        ''' The container the toolstrip was placed on, set through ParentContainer or filled lazily
        ''' from the designer host at design time; it is the starting point for resolving both
        ''' _ParentForm and _PrimaryBusinessObject.
        ''' </summary>
        Private _ParentContainer As IContainerControl
        ''' <summary>
        ''' The Include flags below only drive Visible in SetObjectVisibility; a hidden button still
        ''' has its Enabled state recomputed by the state handlers.
        ''' </summary>
        Private _IncludeNewButton As Boolean = True
		Private _IncludeEditButton As Boolean = True
		Private _IncludeDeleteButton As Boolean = True
		Private _IncludeSaveAndUndoButtons As Boolean = True
        Private _IncludeNavigationButtons As Boolean = True
        ''' <summary>
        ''' Relaxes the single-pending-change rule in three places: New and Delete enabling in
        ''' HandleEditingStateChanged, the navigation gate in HandleNavigated, and the delete prompt
        ''' in cmdDelete_Click.
        ''' </summary>
        Private _AllowMultipleModifedRecords As Boolean = False
        ''' <summary>
        ''' When not Nothing the browse button and the first separator are shown; its presence is
        ''' also what ShouldSerializeBrowseDialog tests, so an attached dialog is the only case
        ''' written to the designer file.
        ''' </summary>
        Private _BrowseDialog As BrowseDialog = Nothing
        ''' <summary>
        ''' False keeps the browse button out of index 0; True moves it to the very front on every
        ''' SetObjectVisibility call.
        ''' </summary>
        Private _ShowBrowseBeforeNew As Boolean = False 'Default to show browse after new
        ''' <summary>
        ''' Declared WithEvents so that the Handles clauses on HandleEditingStateChanged and
        ''' HandleNavigated attach to whatever BaseForm is assigned here and detach from the
        ''' previous one; while it holds Nothing the toolbar receives no form events.
        ''' </summary>
        Private WithEvents _ParentForm As BaseForm = Nothing
        ''' <summary>
        ''' Caption and tooltip defaults are resolved through Localization once, when the instance
        ''' is created. Each matching ShouldSerialize and Reset method repeats the exact same key
        ''' and fallback pair, so changing a pair here without changing it there makes the designer
        ''' persist the default as if it were a custom value.
        ''' </summary>
        Private _NewButtonText As String = Localization.RetrieveTextValue("UI_New", "New")
		Private _NewButtonTooltip As String = Localization.RetrieveTextValue("UI_NewTooltip", "New record")
        ''' <summary>
        ''' A non-empty text key takes precedence over the matching static caption field in
        ''' GetButtonCaption. Key setters do not call SetObjectVisibility, so a key change shows on
        ''' the buttons only at the next refresh triggered by another property.
        ''' </summary>
        Private _NewButtonTextKey As String = ""
		Private _EditButtonText As String = Localization.RetrieveTextValue("UI_Edit", "Edit")
        Private _EditButtonTooltip As String = Localization.RetrieveTextValue("UI_EditTooltip", "Edit the current record")
        Private _EditButtonTextKey As String = ""
		Private _DeleteButtonText As String = Localization.RetrieveTextValue("UI_Delete", "Delete")
        Private _DeleteButtonTooltip As String = Localization.RetrieveTextValue("UI_DeleteTooltip", "Delete the current record")
        Private _DeleteButtonTextKey As String = ""
		Private _SaveButtonText As String = Localization.RetrieveTextValue("UI_Save", "Save")
        Private _SaveButtonTooltip As String = Localization.RetrieveTextValue("UI_SaveTooltip", "Save changes")
        Private _SaveButtonTextKey As String = ""
		Private _UndoButtonText As String = Localization.RetrieveTextValue("UI_Undo", "Undo")
        Private _UndoButtonTooltip As String = Localization.RetrieveTextValue("UI_UndoTooltip", "Undo changes")
        Private _UndoButtonTextKey As String = ""
        Private _BrowseButtonText As String = Localization.RetrieveTextValue("UI_Browse", "Browse")
        Private _BrowseButtonTooltip As String = Localization.RetrieveTextValue("UI_BrowseTooltip", "Browse for a record")
        Private _BrowseButtonTextKey As String = ""
        ''' <summary>
        ''' Navigation buttons carry only tooltips; they have no caption or key fields and no member
        ''' in ButtonType, and SetObjectVisibility never sets their Text.
        ''' </summary>
        Private _NavigateFirstButtonTooltip As String = Localization.RetrieveTextValue("UI_NavigateFirstTooltip", "Move to the first record")
        Private _NavigateLastButtonTooltip As String = Localization.RetrieveTextValue("UI_NavigateLastTooltip", "Move to the last record")
        Private _NavigateNextButtonTooltip As String = Localization.RetrieveTextValue("UI_NavigateNextTooltip", "Move to the next record")
        Private _NavigatePriorButtonTooltip As String = Localization.RetrieveTextValue("UI_NavigatePriorTooltip", "Move to the previos record")

        ''' <summary>
        ''' Selects which key and caption pair GetButtonCaption reads; a value outside the handled
        ''' cases falls through to an empty caption.
        ''' </summary>
        Private Enum ButtonType
            NewButton
			EditButton
			DeleteButton
			SaveButton
            UndoButton
            BrowseButton
        End Enum
#End Region

#Region " Constructors "
        ''' <summary>
        ''' InitializeComponent has to run first because SetObjectVisibility writes to the cmd and
        ''' tsiSep items it creates; the call after it applies the localized default captions,
        ''' tooltips and default visibility to those items.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            SetObjectVisibility()

        End Sub

#End Region

#Region " Designer Serialization "
        ''' <summary>
        ''' The ShouldSerialize and Reset pairs below are found by name by the Windows Forms
        ''' designer. Each ShouldSerialize returns True only when the field differs from the
        ''' localized default, so a NewButtonTooltip of Create Item is written to the designer file
        ''' while the default is not; each Reset restores that default and calls SetObjectVisibility
        ''' so the button shows it at once.
        ''' </summary>
        Private Function ShouldSerializeNewButtonTooltip() As Boolean
            Return Not _NewButtonTooltip.Equals(Localization.RetrieveTextValue("UI_NewTooltip", "New record"))
        End Function

        Private Sub ResetNewButtonTooltip()
            _NewButtonTooltip = Localization.RetrieveTextValue("UI_NewTooltip", "New record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeBrowseButtonTooltip() As Boolean
            Return Not _BrowseButtonTooltip.Equals(Localization.RetrieveTextValue("UI_BrowseTooltip", "Browse for a record"))
        End Function

        Private Sub ResetBrowseButtonTooltip()
            _BrowseButtonTooltip = Localization.RetrieveTextValue("UI_BrowseTooltip", "Browse for a record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeEditButtonTooltip() As Boolean
            Return Not _EditButtonTooltip.Equals(Localization.RetrieveTextValue("UI_EditTooltip", "Edit the current record"))
        End Function

        Private Sub ResetEditButtonTooltip()
            _EditButtonTooltip = Localization.RetrieveTextValue("UI_EditTooltip", "Edit the current record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeSaveButtonTooltip() As Boolean
            Return Not _SaveButtonTooltip.Equals(Localization.RetrieveTextValue("UI_SaveTooltip", "Save changes"))
        End Function

        Private Sub ResetSaveButtonTooltip()
            _SaveButtonTooltip = Localization.RetrieveTextValue("UI_SaveTooltip", "Save changes")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeDeleteButtonTooltip() As Boolean
            Return Not _DeleteButtonTooltip.Equals(Localization.RetrieveTextValue("UI_DeleteTooltip", "Delete the current record"))
        End Function

        Private Sub ResetDeleteButtonTooltip()
            _DeleteButtonTooltip = Localization.RetrieveTextValue("UI_DeleteTooltip", "Delete the current record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeUndoButtonTooltip() As Boolean
            Return Not _UndoButtonTooltip.Equals(Localization.RetrieveTextValue("UI_UndoTooltip", "Undo changes"))
        End Function

        Private Sub ResetUndoButtonTooltip()
            _UndoButtonTooltip = Localization.RetrieveTextValue("UI_UndoTooltip", "Undo changes")
            SetObjectVisibility()
        End Sub

        ''' <summary>
        ''' Navigation tooltip pairs follow the same rule; SetObjectVisibility copies these tooltips
        ''' to cmdFirst, cmdLast, cmdNext and cmdPrior.
        ''' </summary>
        Private Function ShouldSerializeNavigateFirstButtonTooltip() As Boolean
            Return Not _NavigateFirstButtonTooltip.Equals(Localization.RetrieveTextValue("UI_NavigateFirstTooltip", "Move to the first record"))
        End Function

        Private Sub ResetNavigateFirstButtonTooltip()
            _NavigateFirstButtonTooltip = Localization.RetrieveTextValue("UI_NavigateFirstTooltip", "Move to the first record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeNavigateLastButtonTooltip() As Boolean
            Return Not _NavigateLastButtonTooltip.Equals(Localization.RetrieveTextValue("UI_NavigateLastTooltip", "Move to the last record"))
        End Function

        Private Sub ResetNavigateLastButtonTooltip()
            _NavigateLastButtonTooltip = Localization.RetrieveTextValue("UI_NavigateLastTooltip", "Move to the last record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeNavigateNextButtonTooltip() As Boolean
            Return Not _NavigateNextButtonTooltip.Equals(Localization.RetrieveTextValue("UI_NavigateNextTooltip", "Move to the next record"))
        End Function

        Private Sub ResetNavigateNextButtonTooltip()
            _NavigateNextButtonTooltip = Localization.RetrieveTextValue("UI_NavigateNextTooltip", "Move to the next record")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeNavigatePriorButtonTooltip() As Boolean
            Return Not _NavigatePriorButtonTooltip.Equals(Localization.RetrieveTextValue("UI_NavigatePriorTooltip", "Move to the previos record"))
        End Function

        Private Sub ResetNavigatePriorButtonTooltip()
            _NavigatePriorButtonTooltip = Localization.RetrieveTextValue("UI_NavigatePriorTooltip", "Move to the previos record")
            SetObjectVisibility()
        End Sub

        ''' <summary>
        ''' Caption pairs compare only the static caption fields; while a text key is set these
        ''' fields are ignored for display but are still serialized when they differ from the
        ''' default.
        ''' </summary>
        Private Function ShouldSerializeNewButtonText() As Boolean
            Return Not _NewButtonText.Equals(Localization.RetrieveTextValue("UI_New", "New"))
        End Function

        Private Sub ResetNewButtonText()
            _NewButtonText = Localization.RetrieveTextValue("UI_New", "New")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeEditButtonText() As Boolean
            Return Not _EditButtonText.Equals(Localization.RetrieveTextValue("UI_Edit", "Edit"))
        End Function

        Private Sub ResetEditButtonText()
            _EditButtonText = Localization.RetrieveTextValue("UI_Edit", "Edit")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeBrowseButtonText() As Boolean
            Return Not _BrowseButtonText.Equals(Localization.RetrieveTextValue("UI_Browse", "Browse"))
        End Function

        Private Sub ResetBrowseButtonText()
            _BrowseButtonText = Localization.RetrieveTextValue("UI_Browse", "Browse")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeDeleteButtonText() As Boolean
            Return Not _DeleteButtonText.Equals(Localization.RetrieveTextValue("UI_Delete", "Delete"))
        End Function

        Private Sub ResetDeleteButtonText()
            _DeleteButtonText = Localization.RetrieveTextValue("UI_Delete", "Delete")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeSaveButtonText() As Boolean
            Return Not _SaveButtonText.Equals(Localization.RetrieveTextValue("UI_Save", "Save"))
        End Function

        Private Sub ResetSaveButtonText()
            _SaveButtonText = Localization.RetrieveTextValue("UI_Save", "Save")
            SetObjectVisibility()
        End Sub

        Private Function ShouldSerializeUndoButtonText() As Boolean
            Return Not _UndoButtonText.Equals(Localization.RetrieveTextValue("UI_Undo", "Undo"))
        End Function

        Private Sub ResetUndoButtonText()
            _UndoButtonText = Localization.RetrieveTextValue("UI_Undo", "Undo")
            SetObjectVisibility()
        End Sub

        ''' <summary>
        ''' The browse dialog has no DefaultValue attribute, so these two methods decide
        ''' persistence: it is written only when attached, and resetting it detaches the dialog and,
        ''' through SetObjectVisibility, hides the browse button and ties the first separator back
        ''' to IncludeNewButton.
        ''' </summary>
        Private Function ShouldSerializeBrowseDialog() As Boolean
            Return Not _BrowseDialog Is Nothing
        End Function

        Private Sub ResetBrowseDialog()
            _BrowseDialog = Nothing
            SetObjectVisibility()
        End Sub
#End Region

#Region " Private Properties "
        ''' <summary>
        ''' Resolves the primary business object by casting the container straight to BaseForm
        ''' rather than going through ParentForm. When the container is not a BaseForm, or is
        ''' Nothing, the cast or the member access throws and the catch returns Nothing, which
        ''' InitializeObject treats as having no primary business object.
        ''' </summary>
        Private ReadOnly Property _PrimaryBusinessObject() As BusinessLayer
            Get
                Dim objBO As BusinessLayer
                Try
                    objBO = DirectCast(_ParentContainer, BaseForm).PrimaryBusinessObject
                Catch ex As Exception
                    objBO = Nothing
                End Try
                Return objBO
            End Get
        End Property
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' The setter only stores the flag; handlers are attached in InitializeObject, so changing
        ''' it after the form has initialized the toolstrip does not alter existing subscriptions.
        ''' </summary>
        <Category("StrataFrame: Framework"), _
         Description("When True, the MaintenanceFormToolstrip will automatically attached to any BO on the forms IsDirtyChanged event and will then update the toolbar appropriately."), _
         DefaultValue(False)> _
        Public Property AutoManageIsDirtyChangedEvent() As Boolean
            Get
                Return _AutoManageIsDirtyChangedEvent
            End Get
            Set(ByVal Value As Boolean)
                _AutoManageIsDirtyChangedEvent = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter refreshes through SetObjectVisibility, so the browse button moves to or from
        ''' the front immediately, including in the designer.
        ''' </summary>
        <Category("StrataFrame: Framework"), _
        Description("When True, the browse button will appear in front of the new button when a browse dialog is attached to the toolstrip."), _
        DefaultValue(False)> _
        Public Property ShowBrowseBeforeNew() As Boolean
            Get
                Return _ShowBrowseBeforeNew
            End Get
            Set(ByVal Value As Boolean)
                _ShowBrowseBeforeNew = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category("StrataFrame: Framework"), _
        Description("The browse dialog form to display when the Browse button is clicked by the user.")> _
        Public Property BrowseDialog() As BrowseDialog
            Get
                Return _BrowseDialog
            End Get
            Set(ByVal Value As BrowseDialog)
                _BrowseDialog = Value
                SetObjectVisibility()
            End Set
        End Property

        ''' <summary>
        ''' Stored only; button states are not recomputed here, so the new value takes effect at the
        ''' next editing-state or navigation pass.
        ''' </summary>
        <Category("StrataFrame: Framework"), _
        Description("When True, more than a single record can be added or edited at a time before Save or Undo is called.  When False, only a single record may be added or edited before a Save or Undo is required."), _
        DefaultValue(False)> _
        Public Property AllowMultipleModifiedRecords() As Boolean
            Get
                Return _AllowMultipleModifedRecords
            End Get
            Set(ByVal Value As Boolean)
                _AllowMultipleModifedRecords = Value
            End Set
        End Property

        ''' <summary>
        ''' Each inclusion setter refreshes visibility and separators at once; Enabled is left to
        ''' the state handlers.
        ''' </summary>
        <Category("StrataFrame: Framework"), _
         Description("Determines if the New button will be included on the toolbar."), _
         DefaultValue(True)> _
           Public Property IncludeNewButton() As Boolean
            Get
                Return _IncludeNewButton
            End Get
            Set(ByVal Value As Boolean)
                _IncludeNewButton = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category("StrataFrame: Framework"), _
            Description("Determines if the Edit button will be included on the toolbar."), _
            DefaultValue(True)> _
           Public Property IncludeEditButton() As Boolean
            Get
                Return _IncludeEditButton
            End Get
            Set(ByVal Value As Boolean)
                _IncludeEditButton = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category("StrataFrame: Framework"), _
            Description("Determines if the Delete button will be included on the toolbar."), _
            DefaultValue(True)> _
           Public Property IncludeDeleteButton() As Boolean
            Get
                Return _IncludeDeleteButton
            End Get
            Set(ByVal Value As Boolean)
                _IncludeDeleteButton = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category("StrataFrame: Framework"), _
            Description("Determines if the Save and Undo buttons will be included on the toolbar."), _
            DefaultValue(True)> _
           Public Property IncludeSaveAndUndoButtons() As Boolean
            Get
                Return _IncludeSaveAndUndoButtons
            End Get
            Set(ByVal Value As Boolean)
                _IncludeSaveAndUndoButtons = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category("StrataFrame: Framework"), _
            Description("Determines if the Navigation buttons will be included on the toolbar."), _
            DefaultValue(True)> _
           Public Property IncludeNavigationButtons() As Boolean
            Get
                Return _IncludeNavigationButtons
            End Get
            Set(ByVal Value As Boolean)
                _IncludeNavigationButtons = Value
                SetObjectVisibility()
            End Set
        End Property


        ''' <summary>
        ''' Outside design mode the getter simply returns the stored container. In design mode,
        ''' while none is stored, it asks the designer host for its root component and adopts it
        ''' unless the root is the toolstrip itself; a root that does not implement
        ''' IContainerControl makes DirectCast throw, which shows an error box and leaves the
        ''' container Nothing so the next read tries again.
        ''' </summary>
        <Browsable(True)> _
        Public Property ParentContainer() As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                If IsNothing(_ParentContainer) = True And Me.DesignMode = True Then
                    Dim host As System.ComponentModel.Design.IDesignerHost

                    ' GetService returns Nothing when the component is not sited, in which case
                    ' nothing is resolved and Nothing is returned.
                    host = DirectCast(Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
                    If host Is Nothing = False Then
                        Try
                            If host.RootComponent Is Me = False Then
                                _ParentContainer = DirectCast(host.RootComponent, IContainerControl)
                            End If
                        Catch ex As Exception
                            MsgBox("The object that the maintenace form tool strip has been dropped on does not " & Chr(13) & Chr(10) & _
                                   "implement the interface VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl." & _
                                   Chr(13) & Chr(10) & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Invalid Framework Container")
                            _ParentContainer = Nothing
                        End Try
                    End If
                End If

                Return _ParentContainer
            End Get
            Set(ByVal Value As IContainerControl)

                ' The form is resolved only while _ParentForm is still Nothing, so once a form has
                ' been found a later container assignment does not replace it. A BaseForm
                ' container is used directly; any other container is treated as a
                ' ContainerControl, such as a user control, and its ParentForm is taken. A failed
                ' cast or a Nothing container lands in the catch and leaves the form unresolved.
                _ParentContainer = Value

                Try
                    If IsNothing(_ParentForm) = True Then
                        'Determine if parent is a form or a usercontrol. Set the form reference appropriately
                        If _ParentContainer.GetType = GetType(BaseForm) _
                        OrElse _ParentContainer.GetType.IsSubclassOf(GetType(BaseForm)) = True Then
                            ' Assigning the WithEvents field here is what subscribes the two
                            ' form-event handlers.
                            _ParentForm = DirectCast(_ParentContainer, BaseForm)
                        Else
                            ' A user control that is not yet on a form reports ParentForm as
                            ' Nothing, which casts to Nothing without an error; the ParentForm
                            ' property retries the lookup on later reads.
                            _ParentForm = DirectCast(DirectCast(_ParentContainer, System.Windows.Forms.ContainerControl).ParentForm, BaseForm)
                        End If
                    End If
                Catch ex As Exception
                    _ParentForm = Nothing
                End Try

                'Bind the object to the parent Form's ObjectsToInitOnLoad collection
                If _ParentContainer IsNot Nothing Then
                    ' Registering with the container is what later gets InitializeObject called;
                    ' with a Nothing container registration is skipped.
                    _ParentContainer.AddObjectToInitOnLoad(Me)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Runs the same resolution as the ParentContainer setter on every read until a form is
        ''' found, covering a user-control container that was parented after the setter ran. Its
        ''' callers enumerate the form's BO lists without checking for Nothing, so a BaseForm must
        ''' be reachable by the time InitializeObject, the state handlers or any click handler runs.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property ParentForm() As BaseForm
            Get
                'Return a reference to the parent form
                Try
                    If IsNothing(_ParentForm) = True Then
                        'Determine if parent is a form or a usercontrol. Set the form reference appropriately
                        If _ParentContainer.GetType = GetType(BaseForm) _
                        OrElse _ParentContainer.GetType.IsSubclassOf(GetType(BaseForm)) = True Then
                            _ParentForm = DirectCast(_ParentContainer, BaseForm)
                        Else
                            _ParentForm = DirectCast(DirectCast(_ParentContainer, System.Windows.Forms.ContainerControl).ParentForm, BaseForm)
                        End If
                    End If
                Catch ex As Exception
                    _ParentForm = Nothing

                End Try

                Return _ParentForm
            End Get
        End Property

        ''' <summary>
        ''' Ignored for display while NewButtonTextKey is non-empty; the setter still refreshes so
        ''' the change shows whenever no key is set.
        ''' </summary>
        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The new button text caption.")> _
        Public Property NewButtonText() As String
            Get
                Return _NewButtonText
            End Get
            Set(ByVal Value As String)
                _NewButtonText = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The new button tooltip text.")> _
        Public Property NewButtonTooltip() As String
            Get
                Return _NewButtonTooltip
            End Get
            Set(ByVal Value As String)
                _NewButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The Edit button tooltip text.")> _
        Public Property EditButtonTooltip() As String
            Get
                Return _EditButtonTooltip
            End Get
            Set(ByVal Value As String)
                _EditButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
    Description("The Browse button tooltip text.")> _
Public Property BrowseButtonTooltip() As String
            Get
                Return _BrowseButtonTooltip
            End Get
            Set(ByVal Value As String)
                _BrowseButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The Delete button tooltip text.")> _
        Public Property DeleteButtonTooltip() As String
            Get
                Return _DeleteButtonTooltip
            End Get
            Set(ByVal Value As String)
                _DeleteButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The Save button tooltip text.")> _
        Public Property SaveButtonTooltip() As String
            Get
                Return _SaveButtonTooltip
            End Get
            Set(ByVal Value As String)
                _SaveButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The Undo button tooltip text.")> _
        Public Property UndoButtonTooltip() As String
            Get
                Return _UndoButtonTooltip
            End Get
            Set(ByVal Value As String)
                _UndoButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
    Description("The Navigate to first button tooltip text.")> _
Public Property NavigateFirstButtonTooltip() As String
            Get
                Return _NavigateFirstButtonTooltip
            End Get
            Set(ByVal Value As String)
                _NavigateFirstButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
    Description("The Navigate to Last button tooltip text.")> _
Public Property NavigateLastButtonTooltip() As String
            Get
                Return _NavigateLastButtonTooltip
            End Get
            Set(ByVal Value As String)
                _NavigateLastButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
    Description("The Navigate to Next button tooltip text.")> _
Public Property NavigateNextButtonTooltip() As String
            Get
                Return _NavigateNextButtonTooltip
            End Get
            Set(ByVal Value As String)
                _NavigateNextButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
    Description("The Navigate to Prior button tooltip text.")> _
Public Property NavigatePriorButtonTooltip() As String
            Get
                Return _NavigatePriorButtonTooltip
            End Get
            Set(ByVal Value As String)
                _NavigatePriorButtonTooltip = Value
                SetObjectVisibility()
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue of an empty string keeps an unset key out of the designer file; an empty
        ''' key is what makes GetButtonCaption fall back to NewButtonText.
        ''' </summary>
        <Category(MTTS_FRAMEWORK_CATEGORY), _
        DefaultValue(""), _
        Description("The key used to retrieve the NewButtonText from the localization database.")> _
       Public Property NewButtonTextKey() As String
            Get
                Return _NewButtonTextKey
            End Get
            Set(ByVal value As String)
                _NewButtonTextKey = value
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The Edit button text caption.")> _
        Public Property EditButtonText() As String
            Get
                Return _EditButtonText
            End Get
            Set(ByVal Value As String)
                _EditButtonText = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            DefaultValue(""), _
            Description("The key used to retrieve the EditButtonText from the localization database.")> _
           Public Property EditButtonTextKey() As String
            Get
                Return _EditButtonTextKey
            End Get
            Set(ByVal value As String)
                _EditButtonTextKey = value
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The delete button text caption.")> _
        Public Property DeleteButtonText() As String
            Get
                Return _DeleteButtonText
            End Get
            Set(ByVal Value As String)
                _DeleteButtonText = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            DefaultValue(""), _
            Description("The key used to retrieve the DeleteButtonText from the localization database.")> _
           Public Property DeleteButtonTextKey() As String
            Get
                Return _DeleteButtonTextKey
            End Get
            Set(ByVal value As String)
                _DeleteButtonTextKey = value
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The Save button text caption.")> _
        Public Property SaveButtonText() As String
            Get
                Return _SaveButtonText
            End Get
            Set(ByVal Value As String)
                _SaveButtonText = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            DefaultValue(""), _
            Description("The key used to retrieve the SaveButtonText from the localization database.")> _
           Public Property SaveButtonTextKey() As String
            Get
                Return _SaveButtonTextKey
            End Get
            Set(ByVal value As String)
                _SaveButtonTextKey = value
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The undo button text caption.")> _
        Public Property UndoButtonText() As String
            Get
                Return _UndoButtonText
            End Get
            Set(ByVal Value As String)
                _UndoButtonText = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            DefaultValue(""), _
            Description("The key used to retrieve the UndoButtonText from the localization database.")> _
           Public Property UndoButtonTextKey() As String
            Get
                Return _UndoButtonTextKey
            End Get
            Set(ByVal value As String)
                _UndoButtonTextKey = value
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            Description("The browse button text caption.")> _
        Public Property BrowseButtonText() As String
            Get
                Return _BrowseButtonText
            End Get
            Set(ByVal Value As String)
                _BrowseButtonText = Value
                SetObjectVisibility()
            End Set
        End Property

        <Category(MTTS_FRAMEWORK_CATEGORY), _
            DefaultValue(""), _
            Description("The key used to retrieve the BrowseButtonText from the localization database.")> _
           Public Property BrowseButtonTextKey() As String
            Get
                Return _BrowseButtonTextKey
            End Get
            Set(ByVal value As String)
                _BrowseButtonTextKey = value
            End Set
        End Property

#End Region

#Region " Helper Subs and Functions "
        ''' <summary>
        ''' Adds the Isdirty changed event handler to the BOs of the parent form.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub AddIsDirtyHandlers()
            ' Subscribes each BO in the form's save list as it stands at initialization; this is
            ' the only place handlers are added, so a BO that joins the save list afterwards is
            ' not watched.
            If _AutoManageIsDirtyChangedEvent = True Then
                'Add IsDirtyChanged event handler for all ValueSaveable BOs on the parent form
                For Each objBO As BusinessLayer In ParentForm.GetListOfSaveBOs()
                    ' AddressOf on the same method and instance yields an equal delegate, which is
                    ' what lets RemoveIsDirtyHandlers detach this subscription with its own
                    ' AddressOf expression.
                    AddHandler objBO.IsDirtyChanged, AddressOf HandleIsDirtyChangedEvent
                Next objBO
            End If
        End Sub

        ''' <summary>
        ''' Retrieves the button caption text from the localization key or returns the static caption string
        ''' </summary>
        ''' <param name="ItemType">The ButtonType we want to retrieve a caption for</param>
        ''' <returns></returns>
        ''' <remarks>If running under the IDE and a key is set, an empty caption is returned</remarks>
        Private Function GetButtonCaption(ByVal ItemType As ButtonType) As String
            ' Starts empty so that both a key under the designer and an unhandled ButtonType
            ' return an empty caption.
            Dim strCaption As String = ""

            Select Case ItemType
                Case ButtonType.NewButton
                    ' Each case follows the same rule: a non-empty key wins over the static
                    ' caption field. At run time the key is resolved with the one-argument
                    ' RetrieveTextValue call, which gets no fallback text, unlike the field
                    ' initializers. For example, with EditButtonTextKey set to UI_Edit the Edit
                    ' caption is whatever localization returns for UI_Edit; with the key empty it
                    ' is EditButtonText.
                    If _NewButtonTextKey.Length > 0 Then
                        If Me.DesignMode = False Then
                            strCaption = Localization.RetrieveTextValue(_NewButtonTextKey)
                        End If
                    Else
                        strCaption = _NewButtonText
                    End If
                Case ButtonType.BrowseButton
                    If _BrowseButtonTextKey.Length > 0 Then
                        If Me.DesignMode = False Then
                            strCaption = Localization.RetrieveTextValue(_BrowseButtonTextKey)
                        End If
                    Else
                        strCaption = _BrowseButtonText
                    End If
                Case ButtonType.DeleteButton
                    If _DeleteButtonTextKey.Length > 0 Then
                        If Me.DesignMode = False Then
                            strCaption = Localization.RetrieveTextValue(_DeleteButtonTextKey)
                        End If
                    Else
                        strCaption = _DeleteButtonText
                    End If
                Case ButtonType.EditButton
                    If _EditButtonTextKey.Length > 0 Then
                        If Me.DesignMode = False Then
                            strCaption = Localization.RetrieveTextValue(_EditButtonTextKey)
                        End If
                    Else
                        strCaption = _EditButtonText
                    End If
                Case ButtonType.SaveButton
                    If _SaveButtonTextKey.Length > 0 Then
                        If Me.DesignMode = False Then
                            strCaption = Localization.RetrieveTextValue(_SaveButtonTextKey)
                        End If
                    Else
                        strCaption = _SaveButtonText
                    End If
                Case ButtonType.UndoButton
                    If _UndoButtonTextKey.Length > 0 Then
                        If Me.DesignMode = False Then
                            strCaption = Localization.RetrieveTextValue(_UndoButtonTextKey)
                        End If
                    Else
                        strCaption = _UndoButtonText
                    End If
            End Select

            Return strCaption
        End Function

        ''' <summary>
		''' Handles the Is Dirty changed event to work with the Maintenance toolbar.
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks>This event is only hooked up to the save BO's of the form if the
		'''  maintenance toolbar has AutoManageIsDirtyChangedEvent set to true.  This is done in AddIsDirtyHandlers,
		'''  which is called when the parent form initializes this object.</remarks>
        Private Sub HandleIsDirtyChangedEvent(ByVal sender As Object, ByVal e As EventArgs)
            ' Works out the editing state from the BO's dirty flag and the RowState of its current
            ' row. Dirty with an Added row gives Add, dirty with any other row state (or with no
            ' current row, as while a deleted row is saved) gives Edit, and clean gives None. The
            ' sender must be a BusinessLayer, or CType throws.
            Dim currentState As BusinessEditingState = BusinessEditingState.None

            Dim objBO As BusinessLayer = CType(sender, BusinessLayer)

            'Determine the current editing state
            If objBO.IsDirty = True _
            AndAlso objBO.CurrentRow IsNot Nothing AndAlso objBO.CurrentRow.RowState = DataRowState.Added Then
                'Since we are using OnQuery, we can only have one loud record at a time.  
                'If the current row is being added, we are in the add state.
                currentState = BusinessEditingState.Add
            ElseIf objBO.IsDirty = True _
            AndAlso (objBO.CurrentRow Is Nothing OrElse objBO.CurrentRow.RowState <> DataRowState.Added) Then
                'No rows are in the edit state, but the BO is dirty therefore the current row must be an edit
                currentState = BusinessEditingState.Edit
            Else
                currentState = BusinessEditingState.None
            End If

            ' The derived state is written back through InternalEditingState only when it differs,
            ' so the BO's reported EditingState follows its dirty flag, and the state pass below
            ' reads that EditingState from every BO list.
            If objBO.EditingState <> currentState Then
                objBO.InternalEditingState = currentState
            End If

            ' Refreshes the toolbar directly with the derived state instead of waiting for a form
            ' event; since HandleEditingStateChanged reads only EditingState from its argument,
            ' Browse follows this BO's state alone on this pass.
            HandleEditingStateChanged(New EditingStateChangedEventArgs(objBO, currentState))
        End Sub

        ''' <summary>
		''' If AutoManageIsDirtyChangedEvent is set, roll through all save BO's on the parent form and remove
		'''  our handler from their Isdirty event.
		''' </summary>
		''' <remarks></remarks>
		Private Sub RemoveIsDirtyHandlers()
			' Mirrors AddIsDirtyHandlers against the save list as it is at the time of the call,
			' detaching the same delegate from each BO found there.
			If _AutoManageIsDirtyChangedEvent = True Then
				'Remove IsDirtyChanged event handler for all ValueSaveable BOs on the parent form
				For Each objBO As BusinessLayer In ParentForm.GetListOfSaveBOs()
					RemoveHandler objBO.IsDirtyChanged, AddressOf HandleIsDirtyChangedEvent
				Next objBO
			End If
		End Sub

        ''' <summary>
		''' Sets the visibility of the toolbar buttons so that buttons are only visible when they are functional.
		''' </summary>
		''' <remarks>We have to manually set the separator visibility as they aren't smart enough to manage themselves</remarks>
        Private Sub SetObjectVisibility()
			'Set the text
            cmdNew.Text = GetButtonCaption(ButtonType.NewButton)
            ' Captions go through GetButtonCaption so a set key overrides the static text; this
            ' method never touches Enabled, so refreshing layout cannot undo the state set by
            ' HandleEditingStateChanged or HandleNavigated.
            cmdBrowse.Text = GetButtonCaption(ButtonType.BrowseButton)
            cmdEdit.Text = GetButtonCaption(ButtonType.EditButton)
            cmdDelete.Text = GetButtonCaption(ButtonType.DeleteButton)
            cmdSave.Text = GetButtonCaption(ButtonType.SaveButton)
            cmdUndo.Text = GetButtonCaption(ButtonType.UndoButton)

            'Set the tooltips
            cmdNew.ToolTipText = _NewButtonTooltip
            ' Tooltips are copied as stored; unlike captions they have no key, so each holds the
            ' value it had at creation or its last assignment.
            cmdEdit.ToolTipText = _EditButtonTooltip
            cmdBrowse.ToolTipText = _BrowseButtonTooltip
            cmdDelete.ToolTipText = _DeleteButtonTooltip
            cmdSave.ToolTipText = _SaveButtonTooltip
            cmdUndo.ToolTipText = _UndoButtonTooltip
            cmdFirst.ToolTipText = _NavigateFirstButtonTooltip
            cmdLast.ToolTipText = _NavigateLastButtonTooltip
            cmdNext.ToolTipText = _NavigateNextButtonTooltip
            cmdPrior.ToolTipText = _NavigatePriorButtonTooltip

            'Take care of the actions
            cmdNew.Visible = _IncludeNewButton
            ' Separator after the New and Browse group: with no dialog it follows New, so
            ' excluding New hides it too; with a dialog attached the browse button keeps the group
            ' alive, so it shows even when New is excluded. Example: IncludeNewButton False and no
            ' dialog hides New, Browse and tsiSep1 together.
            If IsNothing(_BrowseDialog) = True Then
                'Hide the browse button; the seperator follows the new button
                tsiSep1.Visible = _IncludeNewButton
                cmdBrowse.Visible = False
            Else
                'Make sure the browse button and it's seperator are visible
                tsiSep1.Visible = True
                cmdBrowse.Visible = True
            End If
                cmdEdit.Visible = _IncludeEditButton
                cmdDelete.Visible = _IncludeDeleteButton
                ' tsiSep2 shows when either Edit or Delete is included, so Edit excluded with
                ' Delete included still shows it; it hides only when both are excluded.
                If _IncludeEditButton = True _
                OrElse _IncludeDeleteButton = True Then
                    tsiSep2.Visible = True
                Else
                    tsiSep2.Visible = False
                End If
                cmdSave.Visible = _IncludeSaveAndUndoButtons
                cmdUndo.Visible = _IncludeSaveAndUndoButtons

                cmdFirst.Visible = _IncludeNavigationButtons
                cmdPrior.Visible = _IncludeNavigationButtons
                cmdNext.Visible = _IncludeNavigationButtons
                cmdLast.Visible = _IncludeNavigationButtons
                ' tsiSep3 ends up visible only when both the navigation buttons and Save and Undo
                ' are included: navigation True with Save and Undo False gives False, as does
                ' navigation False with Save and Undo True.
                tsiSep3.Visible = _IncludeNavigationButtons
                If _IncludeSaveAndUndoButtons = False Then
                    tsiSep3.Visible = False
                End If

                'Set the location of the browse button
                If _ShowBrowseBeforeNew = True Then
                    Me.Items.Remove(cmdBrowse)
                    Me.Items.Insert(0, cmdBrowse)
                Else
                    If Me.Items.IndexOf(cmdBrowse) = 0 Then
                        Me.Items.Remove(cmdBrowse)
                        Me.Items.Insert(1, cmdBrowse)
                    End If
                End If
        End Sub

        ''' <summary>
        ''' Recomputes Enabled for New, Browse, Edit, Delete, Save and Undo from the form's BO
        ''' lists, then for navigation. It runs on the form's editing-state event, from
        ''' HandleIsDirtyChangedEvent and from InitializeObject, and reads only EditingState from
        ''' its argument. Each flag starts False, so an empty BO list leaves its button disabled.
        ''' </summary>
        Private Sub HandleEditingStateChanged(ByVal e As EditingStateChangedEventArgs) Handles _ParentForm.FormEditingStateChanged
			'Cycle thru all add bo's to set the Add enable/disabled state
			'Cycle thru all maintained records saveable bo's to set the Dirty state (Save/Undo).

			Dim objBO As BusinessLayer

			'Create temp vars for holding the data of each option on the toolbar
			Dim newEnabled As Boolean = False
			Dim browseEnabled As Boolean = False
			Dim deleteEnabled As Boolean = False
			Dim editEnabled As Boolean = False
			Dim saveEnabled As Boolean = False
			Dim undoEnabled As Boolean = False

			' Browse is enabled only when the argument reports no editing; the BO lists are not
			' consulted for it.
			If e.EditingState = BusinessEditingState.None Then
				'We are not in an editing state, therefore we are free to enable the browse button
				browseEnabled = True
			End If

			'Cycle through all add bo's and determine if we are editing any of them
            For Each objBO In ParentForm.GetListOfAddBOs
				' New stops at the first qualifying add BO. With AllowMultipleModifiedRecords True
				' any add BO qualifies, so New is enabled whenever the add list is not empty; with
				' it False one add BO in the None state is needed, so add BOs in the Add and None
				' states together still enable New.
				If objBO.EditingState = BusinessEditingState.None _
				OrElse AllowMultipleModifiedRecords = True Then
					'If any add Bo is in the None (not adding) state and we allow multi-records to be in an edit state,
					' or if no records anywhere are not in an edit state, we are allowed to add.
					newEnabled = True
					Exit For
				End If
			Next

			'Loop thru all our delete bos and determine if we are in a delete situation for any of them.
            For Each objBO In ParentForm.GetListOfDeleteBOs
				' Delete additionally requires records: a delete BO with a Count of zero is
				' skipped even when AllowMultipleModifiedRecords is True, so an empty list or only
				' empty BOs leave Delete disabled.
				If objBO.Count > 0 Then
					If objBO.EditingState = BusinessEditingState.None _
					OrElse AllowMultipleModifiedRecords = True Then
						'If any Delete Bo is in the None (not deleting) state and we allow multi-records to be in an edit state,
						' or if no records anywhere are not in an edit state, we are allowed to Delete (this un-does an add, so it's basically a "Clear Change").
						deleteEnabled = True
						Exit For
					End If
				End If
			Next

            For Each objBO In ParentForm.GetListOfEditBOs
                ' Edit does not look at AllowMultipleModifiedRecords: a BO qualifies only with at
                ' least one record and the None state, so a single edit BO holding three records
                ' in the Edit state leaves Edit disabled.
                If objBO.Count > 0 Then
                    'To be able to edit, the BO must have at least one record
                    If objBO.EditingState = BusinessEditingState.None Then
                        'We can edit if any of the edit BOs is not in an editing state.
                        editEnabled = True
                        Exit For
                    End If
                End If
            Next

            For Each objBO In ParentForm.GetListOfSaveBOs
                ' Save and Undo read separate lists, so a BO can enable one without the other;
                ' only IsDirty matters here, not EditingState.
                If objBO.IsDirty = True Then
                    'If any of the Maintained records BO's are dirty, enable the Saved button
                    saveEnabled = True
                    Exit For
                End If
            Next

            For Each objBO In ParentForm.GetListOfUndoBOs
                If objBO.IsDirty = True Then
                    'If any of the Maintained records BO's are dirty, enable the Undo button
                    undoEnabled = True
                    Exit For
                End If
            Next

			'Set the enable state for all necessary items on the toolbar
			If cmdBrowse.Enabled <> browseEnabled Then
				cmdBrowse.Enabled = browseEnabled
			End If
			If cmdNew.Enabled <> newEnabled Then
				cmdNew.Enabled = newEnabled
			End If
			If cmdEdit.Enabled <> editEnabled Then
				cmdEdit.Enabled = editEnabled
			End If
			If cmdDelete.Enabled <> deleteEnabled Then
				cmdDelete.Enabled = deleteEnabled
			End If
            If cmdSave.Enabled <> saveEnabled Then
                cmdSave.Enabled = saveEnabled
            End If
            If cmdUndo.Enabled <> undoEnabled Then
                cmdUndo.Enabled = undoEnabled
            End If

            'Call the navigate subs to handle the enabled/disabled state of navigation buttons
            'Handle navigation is passed null as a navigation did not occur to trigger the subs
            HandleNavigated(Nothing)
        End Sub

        ''' <summary>
        ''' Repeats the save-list dirty test from HandleEditingStateChanged because HandleNavigated
        ''' is also reached from the form's navigation event, where no state pass has run; it
        ''' returns False for an empty save list.
        ''' </summary>
        Private Function IsSaveEnabled() As Boolean
            Dim blnSaveEnabled As Boolean = False

            'Loop thru all the save bo's to see if they are dirty
            Dim objBO As BusinessLayer
            For Each objBO In ParentForm.GetListOfSaveBOs
                If objBO.IsDirty = True Then
                    blnSaveEnabled = True
                    Exit For
                End If
            Next

            Return blnSaveEnabled
        End Function

        ''' <summary>
        ''' Enables the four navigation buttons from the position of the first navigate BO. The
        ''' argument is never read, which is why HandleEditingStateChanged can pass Nothing. All
        ''' four start False, so a dirty save BO without AllowMultipleModifiedRecords, an empty
        ''' navigate list, or a first BO that is still editing leaves navigation disabled.
        ''' </summary>
        Private Sub HandleNavigated(ByVal e As NavigatedEventArgs) Handles _ParentForm.FormNavigated
            Dim blnFirstEnabled As Boolean = False
            Dim blnPriorEnabled As Boolean = False
            Dim blnNextEnabled As Boolean = False
            Dim blnLastEnabled As Boolean = False

            'We check if we are in an edit state before we can enable navigation buttons
            'When AllowMultipleModifiedRecords is false, saving soley depends on wether we are in an edit state, therefore it is a fair assumption
            'When AllowMultipleModifiedRecords is true, we depend on wether there are any saveable records to fire up the navigation buttons.  So again,
            'we don't have to worry about if we are in an edit state at this time.
            If IsSaveEnabled() = False _
            OrElse AllowMultipleModifiedRecords = True Then
                Dim objBO As BusinessLayer
                Dim intRow As Integer
                Dim intRows As Integer

                ' Only the first BO in the navigate list decides the state; the loop leaves after
                ' one pass, either at the editing check or at the end.
                For Each objBO In ParentForm.GetListOfNavigateBOs()

                    'Before we can evaluate any of the navigation buttons, any BOs that are on navigate that need a save
                    ' must not be in a save state.
                    If objBO.EditingState <> BusinessEditingState.None _
                    AndAlso AllowMultipleModifiedRecords = False Then
                        Exit For
                    End If

                    ' With Count 5: at CurrentRowIndex 0, Next and Last turn on while First and
                    ' Prior stay off; at 4 it is the reverse; at 2 all four turn on. A Count of 1
                    ' or 0 leaves all four off, since row 0 is then both the first and the last.
                    intRow = objBO.CurrentRowIndex
                    intRows = objBO.Count
                    'If there are records and we aren't on the last
                    'record we can move down
                    If intRows > 0 AndAlso intRow < (intRows - 1) Then
                        blnLastEnabled = True
                        blnNextEnabled = True
                    End If

                    'If there are records and we aren't on the first
                    'record we can move up
                    If intRows > 0 AndAlso intRow > 0 Then
                        blnFirstEnabled = True
                        blnPriorEnabled = True
                    End If

                    'Only the first navigate BO is evaluated
                    Exit For
                Next
            End If

            'enable/disable all toolbar buttons as necessary
            If cmdFirst.Enabled <> blnFirstEnabled Then cmdFirst.Enabled = blnFirstEnabled
            ' Same change-only assignment as in the state handler.
            If cmdPrior.Enabled <> blnPriorEnabled Then cmdPrior.Enabled = blnPriorEnabled
            If cmdNext.Enabled <> blnNextEnabled Then cmdNext.Enabled = blnNextEnabled
            If cmdLast.Enabled <> blnLastEnabled Then cmdLast.Enabled = blnLastEnabled
        End Sub

#End Region

#Region " Control Event Handlers"
        ''' <summary>
        ''' Click handlers only forward to the BaseForm operation; no Enabled state changes here, it
        ''' changes when HandleEditingStateChanged or HandleNavigated next runs.
        ''' </summary>
        Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
			ParentForm.Add(True)
		End Sub

		Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
			ParentForm.Edit(True)
		End Sub

        ''' <summary>
        ''' A prompt is requested only when AllowMultipleModifiedRecords is True and at least one of
        ''' the form's business objects has IncludeInFormDelete set; in every other case, including
        ''' a form with no such BO, Delete receives False as its first argument. The loop does not
        ''' stop early, but the outcome is the same.
        ''' </summary>
        Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
            'When AllowMultipleModifiedRecords is false, skip the prompt on delete.
            'When AllowMultipleModifiedRecords is true, always prompt on delete
            Dim blnSkipPrompt As Boolean = True
            For Each objBO As Business.BusinessLayer In ParentForm.BusinessObjects
                If objBO.IncludeInFormDelete = True Then
                    If AllowMultipleModifiedRecords = True Then
                        blnSkipPrompt = False
                    End If
                End If
            Next

			ParentForm.Delete(Not blnSkipPrompt, True)
		End Sub

		Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
			ParentForm.Save()
		End Sub

		Private Sub cmdUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUndo.Click
			ParentForm.Undo()
		End Sub

		Private Sub cmdFirst_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFirst.Click
			ParentForm.NavigateFirst()
		End Sub

		Private Sub cmdPrior_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrior.Click
			ParentForm.NavigatePrior()
		End Sub

		Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
			ParentForm.NavigateNext()
		End Sub

		Private Sub cmdLast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLast.Click
			ParentForm.NavigateLast()
        End Sub

        ''' <summary>
        ''' The browse button is shown only while a dialog is attached, so this click normally has a
        ''' dialog to open; the dialog's result is not used here.
        ''' </summary>
        Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
            _BrowseDialog.ShowDialog()
        End Sub

#End Region

#Region " IInitOnFormLoad Event Handlers "
        ''' <summary>
        ''' Reports a fixed priority of 0; assigned values are not stored.
        ''' </summary>
        Private Property IInitOnFormLoad_InitializationPriority() As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return 0
            End Get
            Set(ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' Handlers are attached first, then one state pass sets every button so the toolbar
        ''' matches the BOs before any event arrives. With a primary BO its current EditingState
        ''' seeds the pass, so Browse is enabled only if that BO is not editing; without one a None
        ''' state is passed, which enables Browse while still evaluating every BO list.
        ''' </summary>
        Private Sub IInitOnFormLoad_InitializeObject() Implements IInitOnFormLoad.InitializeObject
            AddIsDirtyHandlers()

            If Not _PrimaryBusinessObject Is Nothing Then
                HandleEditingStateChanged(New EditingStateChangedEventArgs(_PrimaryBusinessObject, _PrimaryBusinessObject.EditingState))
            Else
                HandleEditingStateChanged(New EditingStateChangedEventArgs(Nothing, BusinessEditingState.None))
            End If
        End Sub

        Private Event ParentFormLoading As IInitOnFormLoad.ParentFormLoadingEventHandler Implements IInitOnFormLoad.ParentFormLoading

        Private Sub IInitOnFormLoad_RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
        End Sub

#End Region

    End Class

End Namespace
