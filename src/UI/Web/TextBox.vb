' A text box that carries business-binding settings (object name, field, bound property, format,
' direction) and shows a broken-rule message after itself when InError is set. The settings are
' stored here for the binding code to read; BindingEditable maps straight onto Enabled. The
' ShouldSerialize/Reset pair keeps BindingDirection out of the markup while it equals ToAndFromUI.
Imports System.Web.UI

Namespace UI.Web
    <ToolboxData("<{0}:TextBox ID=TextBox1 runat=server></{0}:TextBox>")> _
    <ToolboxBitmap(GetType(System.Web.UI.WebControls.TextBox))>
    Public Class TextBox
        Inherits System.Web.UI.WebControls.TextBox
        Implements IWebBusinessBindable

        ''' <summary>
        ''' The designer finds this pair by name and writes BindingDirection only when it differs
        ''' from ToAndFromUI.
        ''' </summary>
        Private Function ShouldSerializeBindingDirection() As Boolean

            Return _BindingDirection <> BindingDirections.ToAndFromUI

        End Function

        Private Sub ResetBindingDirection()

            Me._BindingDirection = BindingDirections.ToAndFromUI

        End Sub

        Private _BindingField As String = String.Empty
        ''' <summary>
        ''' By default binding reads and writes the Text property.
        ''' </summary>
        Private _BindingProperty As String = "Text"
        Private _BindingFormat As String = String.Empty
        Private _BusinessObjectName As String = String.Empty
        Private _BindingDirection As BindingDirections = BindingDirections.ToAndFromUI
        Private _ErrorMessage As String = String.Empty
        Private _InError As Boolean = False
        Private _IgnoreManageUIReadOnlyState As Boolean = False


        Public Property BindingField() As String Implements IWebBusinessBindable.BindingField
            Get
                Return _BindingField
            End Get
            Set(ByVal Value As String)
                _BindingField = Value
            End Set
        End Property

        Public Property BindingProperty() As String Implements IWebBusinessBindable.BindingProperty
            Get
                Return _BindingProperty
            End Get
            Set(ByVal Value As String)
                _BindingProperty = Value
            End Set
        End Property

        Public Property BindingFormat() As String Implements IWebBusinessBindable.BindingFormat
            Get
                Return _BindingFormat
            End Get
            Set(ByVal Value As String)
                _BindingFormat = Value
            End Set
        End Property

        Public Property BusinessObjectName() As String Implements IWebBusinessBindable.BusinessObjectName
            Get
                Return _BusinessObjectName
            End Get
            Set(ByVal Value As String)
                _BusinessObjectName = Value
            End Set
        End Property

        Public Property IgnoreManageUIReadOnlyState() As Boolean Implements IWebBusinessBindable.IgnoreManageUIReadOnlyState
            Get
                Return _IgnoreManageUIReadOnlyState
            End Get
            Set(ByVal Value As Boolean)
                _IgnoreManageUIReadOnlyState = Value
            End Set
        End Property

        Public Property BindingDirection As BindingDirections Implements IWebBusinessBindable.BindingDirection
            Get
                Return _BindingDirection
            End Get
            Set(ByVal Value As BindingDirections)
                _BindingDirection = Value
            End Set
        End Property

        ''' <summary>
        ''' No separate field: making the box non-editable for binding disables it.
        ''' </summary>
        Public Property BindingEditable() As Boolean Implements IWebBusinessBindable.BindingEditable
            Get
                Return Me.Enabled
            End Get
            Set(ByVal Value As Boolean)
                Me.Enabled = Value
            End Set
        End Property

        Public Property ErrorMessage() As String Implements IWebBusinessBindable.ErrorMessage
            Get
                Return _ErrorMessage
            End Get
            Set(ByVal Value As String)
                _ErrorMessage = Value
            End Set
        End Property

        ''' <summary>
        ''' Set by the binding side; Render checks it on every render to decide whether to append
        ''' broken-rule markup.
        ''' </summary>
        Public Property InError() As Boolean Implements IWebBusinessBindable.InError
            Get
                Return _InError
            End Get
            Set(ByVal Value As Boolean)
                _InError = Value
            End Set
        End Property

        ''' <summary>
        ''' Only one binding per text box, so this is always False.
        ''' </summary>
        Public ReadOnly Property HasAdditionalBindings() As Boolean Implements IWebBusinessBindable.HasAdditionalBindings
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The broken-rule output is written after the base markup and flushed, so it appears
        ''' directly after the input; nothing is added while _InError is False.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            MyBase.Render(writer)
            If _InError Then
                writer.Write(BrokenRuleRenderer.RenderBrokenRule(Me))
                writer.Flush()
            End If
        End Sub

    End Class
End Namespace
