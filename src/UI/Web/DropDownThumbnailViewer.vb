' An ASP.NET web control that renders a clickable image which shows and hides a panel listing
' thumbnail items, each with a title, a view link and an optional description, plus an optional
' translucent shadow panel behind it. On Load it fixes the name of the per-control popup function,
' registers a shared show/hide script once per page and a per-control popup script, and stores the
' item collection in session under the control ID followed by "_Items". At render time
' CreateRenderCode derives element IDs from the control ID, then writes the toggle link, the panel
' (laid out vertically or horizontally) and the shadow, in that order. The client toggle function
' finds those elements by the IDs passed in the link's onclick call. The private
' ShouldSerialize/Reset pairs let the designer persist only values that differ from the field
' defaults.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Web.UI.Design

Namespace UI.Web
''' <summary>
''' ParseChildren(True) makes the page parser treat nested markup as property values, which together
''' with the PersistenceMode on Items lets thumbnail items be declared as inner elements of the
''' control tag.
''' </summary>
<ToolboxData("<{0}:DropDownThumbnailViewer ID=DropDownThumbnailViewer1 runat=server></{0}:DropDownThumbnailViewer>"), ToolboxBitmap(GetType(IconFinder), "DropDownThumbnail.bmp"), ParseChildren(True)> Public Class DropDownThumbnailViewer
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' The initial values here are the defaults that the ShouldSerialize and Reset methods below
    ''' compare against and restore, so changing one means changing its pair as well.
    ''' </summary>
    Private _DisplayDirection As ThumbnailDisplayDirection = ThumbnailDisplayDirection.Vertical
    Private _DisplayStyle As ThumbnailDisplayStyle = ThumbnailDisplayStyle.Absolute
    Private _Shadow As Boolean = True
    ''' <summary>
    ''' Treated as a percentage: RenderDropDownShadow writes it unchanged into an alpha filter and
    ''' divided by 100 as CSS opacity.
    ''' </summary>
    Private _ShadowOpacity As Integer = 25
    Private _DropDownHeight As New Unit(200, UnitType.Pixel)
    Private _DropDownWidth As New Unit(300, UnitType.Pixel)
    Private _ShowImageURL As String = ""
    Private _HideImageURL As String = ""
    Private _MarginTop As New Unit(0, UnitType.Pixel)
    Private _MarginBottom As New Unit(0, UnitType.Pixel)
    Private _MarginLeft As New Unit(0, UnitType.Pixel)
    Private _MarginRight As New Unit(0, UnitType.Pixel)
    Private _DropDownMarginTop As New Unit(0, UnitType.Pixel)
    Private _DropDownMarginBottom As New Unit(0, UnitType.Pixel)
    Private _DropDownMarginLeft As New Unit(0, UnitType.Pixel)
    Private _DropDownMarginRight As New Unit(0, UnitType.Pixel)
    ''' <summary>
    ''' Created once with the control and exposed only read-only, so callers can add or remove items
    ''' but cannot replace the collection; this same instance is what Load puts into session.
    ''' </summary>
    Private _Items As New ThumbNailItemsCollection
    Private _ImageCellCssClass As String = ""
    Private _TextCellCssClass As String = "ThumbTextCell"
    Private _ShowItemDescription As Boolean = True
    Private _ItemSpacing As New Unit(5, UnitType.Pixel)
    Private _DropDownCssClass As String = ""
    Private _DefaultLinkURL As String = ""
    ''' <summary>
    ''' WrapInJavascriptFunction makes each view link call the generated popup function unless the
    ''' item supplies its own LinkOverride.
    ''' </summary>
    Private _DefaultLinkBehavior As ThumbnailDefaultLinkBehavior = ThumbnailDefaultLinkBehavior.WrapInJavascriptFunction
    Private _OverrideJavascriptFunctions As Boolean = False
    Private _PopupWindowWidth As Integer = 640
    Private _PopupWindowHeight As Integer = 480
    Private _ShowPopupToolbar As Boolean = False
    Private _ShowPopupStatus As Boolean = False
    Private _PopupResizable As Boolean = True
    Private _ShowPopupScrollbars As Boolean = False
    Private _ShowPopupMenuBar As Boolean = False
    ''' <summary>
    ''' Base name of the popup function, empty until Load, the OverrideJavascriptFunctions setter or
    ''' the ViewLargerImageFunction getter fills it. The render methods and ViewLargerImageScript
    ''' read this field directly, so they rely on one of those having run first.
    ''' </summary>
    Private _ViewLargerImageName As String = ""
    ''' <summary>
    ''' These four element IDs are filled at the start of CreateRenderCode from the control ID and
    ''' shared by the three render methods and by the client toggle call.
    ''' </summary>
    Private _LinkID As String = ""
    Private _LinkImageID As String = ""
    Private _WindowID As String = ""
    Private _ShadowID As String = ""

#Region " Property Serializers "

#Region " Common Properties "
    ''' <summary>
    ''' The designer finds ShouldSerializeX and ResetX methods by name through reflection, so they
    ''' may stay private. Only Value is compared, so a zero in any unit counts as default and is not
    ''' written into markup.
    ''' </summary>
    Private Function ShouldSerializeMarginTop() As Boolean
        Return _MarginTop.Value <> 0
    End Function

    ''' <summary>
    ''' Restores the same zero-pixel value the field starts with, so a reset property is again
    ''' reported as default.
    ''' </summary>
    Private Sub ResetMarginTop()
        _MarginTop = New Unit(0, UnitType.Pixel)
    End Sub

    Private Function ShouldSerializeMarginBottom() As Boolean
        Return _MarginBottom.Value <> 0
    End Function

    Private Sub ResetMarginBottom()
        _MarginBottom = New Unit(0, UnitType.Pixel)
    End Sub

    Private Function ShouldSerializeMarginLeft() As Boolean
        Return _MarginLeft.Value <> 0
    End Function

    Private Sub ResetMarginLeft()
        _MarginLeft = New Unit(0, UnitType.Pixel)
    End Sub

    Private Function ShouldSerializeMarginRight() As Boolean
        Return _MarginRight.Value <> 0
    End Function

    Private Sub ResetMarginRight()
        _MarginRight = New Unit(0, UnitType.Pixel)
    End Sub
#End Region

#Region " DisplayDirection & DisplayStyle "
    ''' <summary>
    ''' Vertical is the field's starting value, so the direction is persisted only when it has been
    ''' changed away from Vertical.
    ''' </summary>
    Private Function ShouldSerializeDisplayDirection() As Boolean
        Return _DisplayDirection <> ThumbnailDisplayDirection.Vertical
    End Function

    Private Sub ResetDisplayDirection()
        _DisplayDirection = ThumbnailDisplayDirection.Vertical
    End Sub

    Private Function ShouldSerializeDisplayStyle() As Boolean
        Return _DisplayStyle <> ThumbnailDisplayStyle.Absolute
    End Function

    Private Sub ResetDisplayStyle()
        _DisplayStyle = ThumbnailDisplayStyle.Absolute
    End Sub
#End Region

#Region " Dropdown Properties "
    Private Function ShouldSerializeDropDownMarginTop() As Boolean
        Return _DropDownMarginTop.Value <> 0
    End Function

    Private Sub ResetDropDownMarginTop()
        _DropDownMarginTop = New Unit(0, UnitType.Pixel)
    End Sub

    Private Function ShouldSerializeDropDownMarginBottom() As Boolean
        Return _DropDownMarginBottom.Value <> 0
    End Function

    Private Sub ResetDropDownMarginBottom()
        _DropDownMarginBottom = New Unit(0, UnitType.Pixel)
    End Sub

    Private Function ShouldSerializeDropDownMarginLeft() As Boolean
        Return _DropDownMarginLeft.Value <> 0
    End Function

    Private Sub ResetDropDownMarginLeft()
        _DropDownMarginLeft = New Unit(0, UnitType.Pixel)
    End Sub

    Private Function ShouldSerializeDropDownMarginRight() As Boolean
        Return _DropDownMarginRight.Value <> 0
    End Function

    Private Sub ResetDropDownMarginRight()
        _DropDownMarginRight = New Unit(0, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' Unlike the margins the default spacing is 5, so 0 is persisted, and a value of 5 in any unit
    ''' is treated as the default.
    ''' </summary>
    Private Function ShouldSerializeItemSpacing() As Boolean
        Return _ItemSpacing.Value <> 5
    End Function

    Private Sub ResetItemSpacing()
        _ItemSpacing = New Unit(5, UnitType.Pixel)
    End Sub
#End Region

#Region " Text & Image Cell Properties "

    ''' <summary>
    ''' The comparison is case-sensitive, so "thumbtextcell" would be persisted as a non-default
    ''' value.
    ''' </summary>
    Private Function ShouldSerializeTextCellCssClass() As Boolean
        Return _TextCellCssClass.Equals("ThumbTextCell") = False
    End Function

    Private Sub ResetTextCellCssClass()
        _TextCellCssClass = "ThumbTextCell"
    End Sub
#End Region

#Region " Default Link Properties "

    ''' <summary>
    ''' Persisted whenever the enum's numeric value is not zero, while Reset restores
    ''' WrapInJavascriptFunction.
    ''' </summary>
    Private Function ShouldSerializeDefaultLinkBehavior() As Boolean
        Return CInt(_DefaultLinkBehavior) <> 0
    End Function

    Private Sub ResetDefaultLinkBehavior()
        _DefaultLinkBehavior = ThumbnailDefaultLinkBehavior.WrapInJavascriptFunction
    End Sub

#End Region

#End Region

#Region " Public Properties "

#Region " Javascript Properties "
    ''' <summary>
    ''' Fills the function name on first read if Load or the setter has not already done so; with
    ''' the override off and an ID of "Viewer1" this returns "Viewer1_ViewLargerImage(URLPage,
    ''' SessionName, Index)". The parameter list is the shape a hand-written replacement must keep,
    ''' because the rendered links call it with the default URL, the session name and the item
    ''' index. Me.ID is read only when the name is first filled, so a later ID change does not alter
    ''' the stored name.
    ''' </summary>
    <Category("StrataFrame: Javascript Settings"), Description("The name of the function used when the 'View Larger Image' hyperlink is clicked and the DefaultLinkBehavior is wrapped with a Javascript function.  If the javascript functions are over written, the developer must use this name and structure for the wrapped hyperlink to work properly.")> ReadOnly Property ViewLargerImageFunction() As String
        Get
            If _ViewLargerImageName.Length = 0 Then
                If _OverrideJavascriptFunctions = False Then
                    _ViewLargerImageName = Me.ID & "_ViewLargerImage"
                Else
                    _ViewLargerImageName = "ViewLargerImage"
                End If
            End If

            Return _ViewLargerImageName & "(URLPage, SessionName, Index)"
        End Get
    End Property

    ''' <summary>
    ''' The popup flags below only affect the generated popup function; they have no effect when
    ''' OverrideJavascriptFunctions is True.
    ''' </summary>
    <Category("StrataFrame: Javascript Settings"), DefaultValue(False), Description("Determines if the popup window will have a menu bar.")> Public Property ShowPopupMenuBar() As Boolean
        Get
            Return _ShowPopupMenuBar
        End Get
        Set(ByVal Value As Boolean)
            _ShowPopupMenuBar = Value
        End Set
    End Property

    <Category("StrataFrame: Javascript Settings"), DefaultValue(False), Description("Determines if the popup window will have scroll bars.")> Public Property ShowPopupScrollbars() As Boolean
        Get
            Return _ShowPopupScrollbars
        End Get
        Set(ByVal Value As Boolean)
            _ShowPopupScrollbars = Value
        End Set
    End Property

    <Category("StrataFrame: Javascript Settings"), DefaultValue(True), Description("Determines if the popup window is resizable.")> Public Property PopupResizable() As Boolean
        Get
            Return _PopupResizable
        End Get
        Set(ByVal Value As Boolean)
            _PopupResizable = Value
        End Set
    End Property

    <Category("StrataFrame: Javascript Settings"), DefaultValue(False), Description("Determines if the popup window will have a status bar.")> Public Property ShowPopupStatus() As Boolean
        Get
            Return _ShowPopupStatus
        End Get
        Set(ByVal Value As Boolean)
            _ShowPopupStatus = Value
        End Set
    End Property

    <Category("StrataFrame: Javascript Settings"), DefaultValue(False), Description("Determines if the popup window will have a toolbar.")> Public Property ShowPopupToolbar() As Boolean
        Get
            Return _ShowPopupToolbar
        End Get
        Set(ByVal Value As Boolean)
            _ShowPopupToolbar = Value
        End Set
    End Property

    ''' <summary>
    ''' Width and height are written into the window.open feature string by ViewLargerImageScript as
    ''' plain integers.
    ''' </summary>
    <Category("StrataFrame: Javascript Settings"), DefaultValue(640), Description("The width of the popup window.")> Public Property PopupWindowWidth() As Integer
        Get
            Return _PopupWindowWidth
        End Get
        Set(ByVal Value As Integer)
            _PopupWindowWidth = Value
        End Set
    End Property

    <Category("StrataFrame: Javascript Settings"), DefaultValue(480), Description("The height of the popup window.")> Public Property PopupWindowHeight() As Integer
        Get
            Return _PopupWindowHeight
        End Get
        Set(ByVal Value As Integer)
            _PopupWindowHeight = Value
        End Set
    End Property

#End Region

#Region " Link Properties "

    ''' <summary>
    ''' Read per item while rendering; an item's non-empty LinkOverride takes precedence over this
    ''' setting.
    ''' </summary>
    <Category("StrataFrame: Behavior"), Description("Determines how the DefaultLinkURL will be referenced.  By default, the DefaultLinkURL is wrapped in an internal javascript function named ViewLargerImage().")> Public Property DefaultLinkBehavior() As ThumbnailDefaultLinkBehavior
        Get
            Return _DefaultLinkBehavior
        End Get
        Set(ByVal Value As ThumbnailDefaultLinkBehavior)
            _DefaultLinkBehavior = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the flag, the setter rewrites the function name so that rendered links and
    ''' any generated script agree: False gives the control ID plus "_ViewLargerImage", True gives
    ''' the fixed "ViewLargerImage". When True, GenerateUniqueJavascriptFunctions emits an empty
    ''' script block, so the page itself must define that function.
    ''' </summary>
    <Category("StrataFrame: Javascript Settings"), DefaultValue(False), Description("When True, the javascript functions that are dynamically created to interact with the drop down window items will not be created.  It will then be the developers responsibility to create the javascript functions.")> Public Property OverrideJavascriptFunctions() As Boolean
        Get
            Return _OverrideJavascriptFunctions
        End Get
        Set(ByVal Value As Boolean)
            _OverrideJavascriptFunctions = Value

            If _OverrideJavascriptFunctions = False Then
                _ViewLargerImageName = Me.ID & "_ViewLargerImage"
            Else
                _ViewLargerImageName = "ViewLargerImage"
            End If

        End Set
    End Property

    ''' <summary>
    ''' Recomputed from the control ID on every read. Load stores Items under this key, and wrapped
    ''' view links pass it to the popup function, which sends it as the vname query value; two
    ''' viewers with the same ID would therefore share one session entry.
    ''' </summary>
    <Category("StrataFrame: Contents"), Description("The name of the session variable to populate with the thumbnail items collection when the 'view larger image' link is selected.  This allows downstream pages to reference and use this collection.  (i.e. a slide show)")> ReadOnly Property SessionVariableName() As String
        Get
            Return Me.ID & "_Items"
        End Get
    End Property

    ''' <summary>
    ''' With WrapInJavascriptFunction this becomes the first argument of the popup call and the
    ''' script appends the query string to it; otherwise the text itself is placed in the onclick
    ''' attribute, so it must then be script.
    ''' </summary>
    <Category("StrataFrame: Behavior"), Description("The URL called when the view link is selected.  This can be over written inside of the each individual item."), Editor(GetType(UrlEditor), GetType(UITypeEditor))> Public Property DefaultLinkURL() As String
        Get
            Return _DefaultLinkURL
        End Get
        Set(ByVal Value As String)
            _DefaultLinkURL = Value
        End Set
    End Property

#End Region

#Region " Common Properties "
    ''' <summary>
    ''' Written as the panel's class after its inline style, so the inline size, border and
    ''' background values written by RenderDropDownWindow still apply alongside it.
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The cascade style sheet class associated with the background of the drop down window.")> Public Property DropDownCssClass() As String
        Get
            Return _DropDownCssClass
        End Get
        Set(ByVal Value As String)
            _DropDownCssClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as padding before every item except the first, as padding-top in the vertical layout
    ''' and padding-left in the horizontal one, using Unit.ToString, e.g. "5px".
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The spacing that appears between each item within the drop down window.")> Public Property ItemSpacing() As Unit
        Get
            Return _ItemSpacing
        End Get
        Set(ByVal Value As Unit)
            _ItemSpacing = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, a description block is written only for items whose Description is not empty.
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("Indicates whether the description for each item will appear in the drop down window."), DefaultValue(True)> Public Property ShowItemDescription() As Boolean
        Get
            Return _ShowItemDescription
        End Get
        Set(ByVal Value As Boolean)
            _ShowItemDescription = Value
        End Set
    End Property

    <Category("StrataFrame: CSS Classes"), Description("The CSS class to apply to the thumbnail image cell.")> Public Property ImageCellCssClass() As String
        Get
            Return _ImageCellCssClass
        End Get
        Set(ByVal Value As String)
            _ImageCellCssClass = Value
        End Set
    End Property

    <Category("StrataFrame: CSS Classes"), Description("The CSS Class to apply to the cell containing the text.")> Public Property TextCellCssClass() As String
        Get
            Return _TextCellCssClass
        End Get
        Set(ByVal Value As String)
            _TextCellCssClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Items whose ThumbNailImageURL or FullImageURL starts with "~/" have those values rewritten
    ''' in place during rendering.
    ''' </summary>
    <Category("StrataFrame: Contents"), Description("The items displayed in the drop down window."), Editor(GetType(System.ComponentModel.Design.CollectionEditor), GetType(UITypeEditor)), PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property Items() As ThumbNailItemsCollection
        Get
            Return _Items
        End Get
    End Property

#Region " Margin/Size Properties "

    ''' <summary>
    ''' The drop-down margins style the panel; RenderDropDownShadow copies the bottom and right
    ''' values and adds 10 to the top and left values so the shadow appears offset.
    ''' </summary>
    <Category("StrataFrame: Margins"), Description("The number of pixels added to the top of the drop down window.")> Public Property DropDownMarginTop() As Unit
        Get
            Return _DropDownMarginTop
        End Get
        Set(ByVal Value As Unit)
            _DropDownMarginTop = Value
        End Set
    End Property

    <Category("StrataFrame: Margins"), Description("The number of pixels added to the bottom of the drop down window.")> Public Property DropDownMarginBottom() As Unit
        Get
            Return _DropDownMarginBottom
        End Get
        Set(ByVal Value As Unit)
            _DropDownMarginBottom = Value
        End Set
    End Property

    <Category("StrataFrame: Margins"), Description("The number of pixels added to the left of the drop down window.")> Public Property DropDownMarginLeft() As Unit
        Get
            Return _DropDownMarginLeft
        End Get
        Set(ByVal Value As Unit)
            _DropDownMarginLeft = Value
        End Set
    End Property

    <Category("StrataFrame: Margins"), Description("The number of pixels added to the right of the drop down window.")> Public Property DropDownMarginRight() As Unit
        Get
            Return _DropDownMarginRight
        End Get
        Set(ByVal Value As Unit)
            _DropDownMarginRight = Value
        End Set
    End Property

    ''' <summary>
    ''' These four outer margins style the DIV holding the toggle link, not the panel.
    ''' </summary>
    <Category("StrataFrame: Margins"), Description("The number of pixels for the top margin.")> Public Property MarginTop() As Unit
        Get
            Return _MarginTop
        End Get
        Set(ByVal Value As Unit)
            _MarginTop = Value
        End Set
    End Property

    <Category("StrataFrame: Margins"), Description("The number of pixels for the bottom margin.")> Public Property MarginBottom() As Unit
        Get
            Return _MarginBottom
        End Get
        Set(ByVal Value As Unit)
            _MarginBottom = Value
        End Set
    End Property

    <Category("StrataFrame: Margins"), Description("The number of pixels for the left margin.")> Public Property MarginLeft() As Unit
        Get
            Return _MarginLeft
        End Get
        Set(ByVal Value As Unit)
            _MarginLeft = Value
        End Set
    End Property

    <Category("StrataFrame: Margins"), Description("The number of pixels for the right margin.")> Public Property MarginRight() As Unit
        Get
            Return _MarginRight
        End Get
        Set(ByVal Value As Unit)
            _MarginRight = Value
        End Set
    End Property

#End Region

#Region " Image Properties "
    ''' <summary>
    ''' A leading "~/" is resolved to an application path when the toggle link renders and the
    ''' result is stored back here. When empty, the link shows placeholder text instead of an image.
    ''' </summary>
    <Category("StrataFrame: Images"), Description("The image used when the drop down window is not visible."), Editor(GetType(ImageUrlEditor), GetType(UITypeEditor))> Public Property ShowImageURL() As String
        Get
            Return _ShowImageURL
        End Get
        Set(ByVal Value As String)
            _ShowImageURL = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the toggle script as the image to show while the panel is open; a leading "~/" is
    ''' resolved the same way as for ShowImageURL.
    ''' </summary>
    <Category("StrataFrame: Images"), Description("The image used when the drop down window is visible."), Editor(GetType(ImageUrlEditor), GetType(UITypeEditor))> Public Property HideImageURL() As String
        Get
            Return _HideImageURL
        End Get
        Set(ByVal Value As String)
            _HideImageURL = Value
        End Set
    End Property
#End Region

#Region " DropDown Properties "
    <Category("StrataFrame: Appearance"), Description("The height of the drop down window.")> Public Property DropDownHeight() As Unit
        Get
            Return _DropDownHeight
        End Get
        Set(ByVal Value As Unit)
            _DropDownHeight = Value
        End Set
    End Property

    <Category("StrataFrame: Appearance"), Description("The width of the drop down window.")> Public Property DropDownWidth() As Unit
        Get
            Return _DropDownWidth
        End Get
        Set(ByVal Value As Unit)
            _DropDownWidth = Value
        End Set
    End Property

    <Category("StrataFrame: Appearance"), Description("Determines if the drop down will have a shadow."), DefaultValue(True)> Public Property Shadow() As Boolean
        Get
            Return _Shadow
        End Get
        Set(ByVal Value As Boolean)
            _Shadow = Value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made; the value is written unchanged into the alpha filter and divided by
    ''' 100 for CSS opacity.
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The opacity of the shadow (between 0 and 99)"), DefaultValue(25)> Public Property ShadowOpacity() As Integer
        Get
            Return _ShadowOpacity
        End Get
        Set(ByVal Value As Integer)
            _ShadowOpacity = Value
        End Set
    End Property
#End Region

#Region " DisplayStyle "
    ''' <summary>
    ''' Vertical renders one row per item with the image beside its text; any other value renders
    ''' all items in one row with the text under each image.
    ''' </summary>
    <Category("StrataFrame: Behavior"), Description("The direction the contents of the window will displayed.")> Public Property DisplayDirection() As ThumbnailDisplayDirection
        Get
            Return _DisplayDirection
        End Get
        Set(ByVal Value As ThumbnailDisplayDirection)
            _DisplayDirection = Value
        End Set
    End Property

    ''' <summary>
    ''' Absolute positions both the panel and the shadow absolutely and is required for the shadow
    ''' to receive any styling; otherwise the panel flows in the page.
    ''' </summary>
    <Category("StrataFrame: Behavior"), Description("Determines how the control will appear within the page.")> Public Property DisplayStyle() As ThumbnailDisplayStyle
        Get
            Return _DisplayStyle
        End Get
        Set(ByVal Value As ThumbnailDisplayStyle)
            _DisplayStyle = Value
        End Set
    End Property

#End Region

#Region " Color & Border Properties "

    ''' <summary>
    ''' Reading the property while it is unset stores White in the base control, so later reads and
    ''' the background-color written for the panel see that stored value instead of an empty color.
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The background color within the drop down window.")> Overrides Property BackColor() As System.Drawing.Color
        Get
            If MyBase.BackColor.IsEmpty Then MyBase.BackColor = Color.White
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern: the first read of an unset style stores Solid in the base control before
    ''' returning it.
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The border style displayed around the drop down window.")> Public Overrides Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
        Get
            If MyBase.BorderStyle = WebControls.BorderStyle.NotSet Then MyBase.BorderStyle = WebControls.BorderStyle.Solid
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.BorderStyle)
            MyBase.BorderStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty width is replaced by 1 pixel on read, which GetBorderSettings then writes as "1px".
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The border width around the drop down window.")> Public Overrides Property BorderWidth() As System.Web.UI.WebControls.Unit
        Get
            If MyBase.BorderWidth.IsEmpty Then MyBase.BorderWidth = New Unit(1, UnitType.Pixel)
            Return MyBase.BorderWidth
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.Unit)
            MyBase.BorderWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty color becomes Blue on read, which ConvertColorToHEX turns into "#0000FF".
    ''' </summary>
    <Category("StrataFrame: Appearance"), Description("The border color around the drop down window.")> Public Overrides Property BorderColor() As System.Drawing.Color
        Get
            If MyBase.BorderColor.IsEmpty Then MyBase.BorderColor = Color.Blue
            Return MyBase.BorderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BorderColor = Value
        End Set
    End Property

#End Region

#End Region

#End Region

#Region " Render Overrides "
    ''' <summary>
    ''' Writes only the control's own markup; the base WebControl tag and its attributes are not
    ''' rendered.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        CreateRenderCode(writer)
    End Sub

    ''' <summary>
    ''' A hidden control writes nothing; a visible one renders its markup directly instead of going
    ''' through the base implementation.
    ''' </summary>
    Public Overrides Sub RenderControl(ByVal writer As System.Web.UI.HtmlTextWriter)
        If Me.Visible = False Then Exit Sub
        CreateRenderCode(writer)
    End Sub
#End Region

#Region " Rendering Methods "
    ''' <summary>
    ''' Must assign these IDs before the three render calls because they all read them; with an ID
    ''' of "Viewer1" they become "Viewer1_Link", "Viewer1_LinkImage", "Viewer1_Window" and
    ''' "Viewer1_Shadow". The link's onclick names the window and shadow IDs, so the three pieces
    ''' must be rendered together from the same ID.
    ''' </summary>
    Private Sub CreateRenderCode(ByVal writer As System.Web.UI.HtmlTextWriter)

        ' Create Control Variables
        _LinkID = Me.ID & "_Link"
        _LinkImageID = Me.ID & "_LinkImage"
        _WindowID = Me.ID & "_Window"
        _ShadowID = Me.ID & "_Shadow"

        ' Create link to show/hides the drop down window
        Me.RenderShowHideLink(writer)

        ' Create Drop down window
        Me.RenderDropDownWindow(writer)

        ' Create the shadow window
        Me.RenderDropDownShadow(writer)
    End Sub

#Region " General Rendering Methods "
    ''' <summary>
    ''' Builds a two-column row per item: the thumbnail cell, and a text cell holding the title, the
    ''' view link and the optional description. ThumbNailImageURL is resolved and stored back into
    ''' the item, so later renders find no "~/" and leave it alone. nItemCounter numbers items from
    ''' 0; it makes each view span ID unique and is the Index passed to the popup function, so it
    ''' matches the item's position in Items.
    ''' </summary>
    Private Sub RenderVerticalTable(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Display the thumbnails and the descriptions (vertically)
        Const FIRST_CELL_IN_TABLE As Boolean = True

        ' True only for the first row, so that row gets no top padding and each later row is
        ' separated by ItemSpacing.
        Dim bItemIsFirstInTable As Boolean = FIRST_CELL_IN_TABLE
        Dim Item As ThumbNailItem
        Dim sViewLinkID As String = Me.ID & "_ViewLink"
        Dim nItemCounter As Integer = 0

        writer.Write("<table>")
        For Each Item In Me._Items

            ' Resolve the '~/' at the beginning of the thumbnail path.  This is used for the design UI
            If Item.ThumbNailImageURL.StartsWith("~/") = True Then Item.ThumbNailImageURL = ResolveUrl(Item.ThumbNailImageURL)
            ' FullImageURL is not rendered by this control; only its leading '~/' is removed.
            If Item.FullImageURL.StartsWith("~/") = True Then Item.FullImageURL = Item.FullImageURL.Substring(2)

            ' With an ID of "Viewer1" the third item gets "Viewer1_ViewLink2"; the hover handlers
            ' look the span up by this ID.
            sViewLinkID = Me.ID & "_ViewLink" & nItemCounter.ToString

            writer.Write("<tr>")
            writer.Write("<td class='")
            writer.Write(Me._ImageCellCssClass & "'")
            If bItemIsFirstInTable = FIRST_CELL_IN_TABLE Then
                writer.Write(">")
            Else
                writer.Write(" style='padding-top: " & Me._ItemSpacing.ToString & "'>")
            End If

            ' Write the image
            writer.Write("<img border='0' src='" & Item.ThumbNailImageURL & "'>")

            ' Write the text
            writer.Write("</td><td class='")
            writer.Write(Me._TextCellCssClass & "'")
            If bItemIsFirstInTable = FIRST_CELL_IN_TABLE Then
                writer.Write(">")
            Else
                writer.Write(" style='padding-top: " & Me._ItemSpacing.ToString & "'>")
            End If

            ' Write the title
            writer.Write("<span class='" & Item.TitleCssClass & "'>")
            writer.Write(Item.Title)
            writer.Write("</span><br>")

            ' Write the 'View Larger Image' Link (or it's over written value)
            writer.Write("<span id='" & sViewLinkID & "' class='" & Item.ViewImageTextCssClass & "'")
            writer.Write(" onclick=""")
            ' The onclick text is chosen per item. A non-empty LinkOverride is written verbatim;
            ' otherwise wrapping yields, for the third item,
            ' javascript:Viewer1_ViewLargerImage('Large.aspx','Viewer1_Items','2'); and any other
            ' behavior writes DefaultLinkURL itself as the handler text.
            If Item.LinkOverride.Length > 0 Then
                writer.Write(Item.LinkOverride)
            ElseIf Me._DefaultLinkBehavior = ThumbnailDefaultLinkBehavior.WrapInJavascriptFunction Then
                ' Reads the field rather than ViewLargerImageFunction, so it depends on Load
                ' having set the name before rendering.
                writer.Write("javascript:" & _ViewLargerImageName & "('")
                writer.Write(Me._DefaultLinkURL & "','")
                writer.Write(Me.SessionVariableName & "','")
                writer.Write(nItemCounter.ToString & "');")
            Else
                writer.Write(Me._DefaultLinkURL)
            End If
            ' Closes the double-quoted onclick attribute; hovering swaps the span's class to the
            ' hover class and mouse-out restores ViewImageTextCssClass.
            writer.Write(""" style='cursor: pointer'")
            writer.Write(" onmouseover=""javascript:document.getElementById('" & sViewLinkID & "').className = '" & Item.ViewImageTextHoverCssClass & "';""")
            writer.Write(" onmouseout=""javascript:document.getElementById('" & sViewLinkID & "').className = '" & Item.ViewImageTextCssClass & "';"">" & Item.ViewImageText)
            writer.Write("</span>")

            ' Write the description
            If _ShowItemDescription = True AndAlso Item.Description.Length > 0 Then
                writer.Write("<br><div class='" & Item.DescriptionCssClass & "'>")
                writer.Write(Item.Description)
                writer.Write("</div>")
            End If

            writer.Write("</td></tr>")

            ' Reset the "First Cell" flag
            bItemIsFirstInTable = Not FIRST_CELL_IN_TABLE

            ' Increment the counters
            nItemCounter += 1
        Next
        writer.Write("</table>")

    End Sub

    ''' <summary>
    ''' Lays all items out in one table row, each cell holding a nested table with the image above
    ''' the text. Here the click and hover handlers sit on the title span, so the title acts as the
    ''' link and mouse-out restores TitleCssClass; the view-image text below it is plain text with
    ''' no handler.
    ''' </summary>
    Private Sub RenderHorizontalTable(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Display the thumbnails and the descriptions (horizontally)
        Const FIRST_CELL_IN_TABLE As Boolean = True

        Dim bItemIsFirstInTable As Boolean = FIRST_CELL_IN_TABLE
        Dim Item As ThumbNailItem
        Dim sViewLinkID As String = Me.ID & "_ViewLink"
        Dim nItemCounter As Integer = 0

        writer.Write("<table><tr>")
        For Each Item In Me._Items

            ' Resolve (thumbnail) or remove (full image) the '~/' at the beginning of the paths.  This is used for the design UI
            If Item.ThumbNailImageURL.StartsWith("~/") = True Then Item.ThumbNailImageURL = ResolveUrl(Item.ThumbNailImageURL)
            If Item.FullImageURL.StartsWith("~/") = True Then Item.FullImageURL = Item.FullImageURL.Substring(2)

            sViewLinkID = Me.ID & "_ViewLink" & nItemCounter.ToString

            writer.Write("<td")
            ' Every cell after the first gets a left padding of ItemSpacing to separate it from
            ' its neighbor.
            If bItemIsFirstInTable = FIRST_CELL_IN_TABLE Then
                writer.Write(">")
            Else
                writer.Write(" style='padding-left: " & Me._ItemSpacing.ToString & "'>")
            End If

            writer.Write("<table><tr><td class='")
            writer.Write(Me._ImageCellCssClass & "'>")

            ' Write the image
            writer.Write("<img border='0' src='" & Item.ThumbNailImageURL & "'>")

            ' Write the title
            writer.Write("</td></tr><tr><td class='")
            writer.Write(Me._TextCellCssClass & "'>")
            writer.Write("<span id='" & sViewLinkID & "' class='" & Item.TitleCssClass & "'")
            writer.Write(" onclick=""")
            If Item.LinkOverride.Length > 0 Then
                writer.Write(Item.LinkOverride)
            ElseIf Me._DefaultLinkBehavior = ThumbnailDefaultLinkBehavior.WrapInJavascriptFunction Then
                writer.Write("javascript:" & _ViewLargerImageName & "('")
                writer.Write(Me._DefaultLinkURL & "','")
                writer.Write(Me.SessionVariableName & "','")
                writer.Write(nItemCounter.ToString & "');")
            Else
                writer.Write(Me._DefaultLinkURL)
            End If
            writer.Write(""" style='cursor: pointer'")
            writer.Write(" onmouseover=""javascript:document.getElementById('" & sViewLinkID & "').className = '" & Item.ViewImageTextHoverCssClass & "';""")
            writer.Write(" onmouseout=""javascript:document.getElementById('" & sViewLinkID & "').className = '" & Item.TitleCssClass & "';"">" & Item.Title)
            writer.Write("</span>")

            ' Write the description
            If _ShowItemDescription = True AndAlso Item.Description.Length > 0 Then
                writer.Write("<br><div class='" & Item.DescriptionCssClass & "'>")
                writer.Write(Item.Description)
                writer.Write("</div>")
            End If

            ' Write the 'View Larger Image' Link
            writer.Write("<br><span class='" & Item.ViewImageTextCssClass & "'>")
            writer.Write(Item.ViewImageText)
            writer.Write("</span><br></td></tr></table>")
            writer.Write("</td>")

            ' Reset the "First Cell" flag
            bItemIsFirstInTable = Not FIRST_CELL_IN_TABLE

            ' Increment the counters
            nItemCounter += 1
        Next
        writer.Write("</tr></table>")

    End Sub

#Region " Show/Hide Link "
    ''' <summary>
    ''' A leading "~/" in either image URL is resolved once and written back to the field, so the
    ''' values passed to the script are paths the browser can use.
    ''' </summary>
    Private Sub RenderShowHideLink(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Resolve the '~/' at the beginning of the path.  This is used for the design UI
        If _ShowImageURL.StartsWith("~/") = True Then _ShowImageURL = ResolveUrl(_ShowImageURL)
        If _HideImageURL.StartsWith("~/") = True Then _HideImageURL = ResolveUrl(_HideImageURL)

        ' Write the link
        writer.Write("<DIV ID='")
        writer.Write(_LinkID & "' style='")
        ' WriteStyleAttribute appends "name:value;" text, so the four margins fill the style
        ' attribute opened just before.
        writer.WriteStyleAttribute("margin-bottom", _MarginBottom.ToString)
        writer.WriteStyleAttribute("margin-top", Me._MarginTop.ToString)
        writer.WriteStyleAttribute("margin-left", _MarginLeft.ToString)
        writer.WriteStyleAttribute("margin-right", _MarginRight.ToString)
        ' Calls the shared toggle function from the common script block, passing the link, window,
        ' shadow and image IDs and then both image URLs, in the order its parameter list expects.
        writer.Write("' onclick=""ShowHideThumbNailDropDown")
        ' Pass parameters to the script
        ' - Link ID, DropDown Window ID, Shadow ID, Image ID, On Image URL, Off Image URL
        writer.Write("('")
        writer.Write(_LinkID & "','")
        writer.Write(_WindowID & "','")
        writer.Write(_ShadowID & "','")
        writer.Write(_LinkImageID & "','")
        writer.Write(_ShowImageURL & "','")
        writer.Write(_HideImageURL & "');")
        writer.Write(""">")
        writer.Write(writer.NewLine)

        ' Without a show image no IMG element is written; the toggle script checks that the
        ' element exists before changing its src, so toggling still works with the placeholder
        ' text.
        If Me._ShowImageURL.Length > 0 Then
            ' Write the image
            writer.Write("<IMG ID='")
            writer.Write(_LinkImageID & "' border='0' style='cursor: pointer;' src='")
            writer.Write(Me._ShowImageURL)
            writer.Write("'>")
        Else
            ' Write default
            writer.Write("[Select Show/Hide Image URLs]")
        End If

        writer.Write("</DIV>")
    End Sub
#End Region

#Region " DropDown Window "
    ''' <summary>
    ''' The panel starts hidden with display none and is shown by the toggle script. It scrolls its
    ''' contents within the configured height and width, sits above the shadow through z-index 1,
    ''' and uses the border and background properties whose getters supply defaults.
    ''' </summary>
    Private Sub RenderDropDownWindow(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Write the id & attributes
        writer.Write("<DIV id='")
        writer.Write(_WindowID & "'")
        writer.Write(" style='")
        writer.WriteStyleAttribute("z-index", "1")
        writer.WriteStyleAttribute("margin-bottom", _DropDownMarginBottom.ToString)
        writer.WriteStyleAttribute("margin-top", _DropDownMarginTop.ToString)
        writer.WriteStyleAttribute("margin-left", _DropDownMarginLeft.ToString)
        writer.WriteStyleAttribute("margin-right", _DropDownMarginRight.ToString)
        ' Reading BorderStyle stores Solid when it is unset, so with all border properties unset
        ' the border is written as "Solid 1px #0000FF".
        If BorderStyle <> WebControls.BorderStyle.NotSet Then writer.WriteStyleAttribute("border", GetBorderSettings())
        writer.WriteStyleAttribute("height", _DropDownHeight.ToString)
        writer.WriteStyleAttribute("width", _DropDownWidth.ToString)
        writer.WriteStyleAttribute("overflow", "auto")
        writer.WriteStyleAttribute("display", "none")
        writer.WriteStyleAttribute("background-color", ConvertColorToHEX(BackColor))
        ' Only the Absolute style takes the panel out of the page flow, which is when the top and
        ' left values set by the toggle script place it.
        If _DisplayStyle = ThumbnailDisplayStyle.Absolute Then writer.WriteStyleAttribute("position", "absolute")

        ' Write the class name
        writer.Write("' class='")
        writer.Write(_DropDownCssClass)

        writer.Write("'>")
        ' Write the table of contents
        If _DisplayDirection = ThumbnailDisplayDirection.Vertical Then
            Me.RenderVerticalTable(writer)
        Else
            Me.RenderHorizontalTable(writer)
        End If
        ' Closes the panel DIV; the shadow DIV is written after it by CreateRenderCode.
        writer.Write("</div>")
    End Sub
#End Region

#Region " Shadow Window "
    ''' <summary>
    ''' The shadow DIV is always written so the toggle script can find it by ID. Only with Shadow on
    ''' and the Absolute style is it styled: a black box the size of the panel, made translucent by
    ''' the opacity values and placed behind the panel through z-index 0. Otherwise it is an empty
    ''' DIV without a style.
    ''' </summary>
    Private Sub RenderDropDownShadow(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Write the id & attributes
        writer.Write("<DIV id='")
        writer.Write(_ShadowID & "'")
        If _Shadow = True AndAlso _DisplayStyle = ThumbnailDisplayStyle.Absolute Then
            writer.Write(" style='")
            writer.WriteStyleAttribute("z-index", "0")
            writer.WriteStyleAttribute("margin-bottom", Me._DropDownMarginBottom.ToString)
            ' Shifts the shadow 10 from the panel's margins: a top margin of 0 becomes 10,
            ' converted to a pixel Unit and written as "10px". CInt works on Value alone, so the
            ' result is always in pixels whatever unit the original margin used.
            writer.WriteStyleAttribute("margin-top", CType(CInt(_DropDownMarginTop.Value + 10), Unit).ToString)
            writer.WriteStyleAttribute("margin-left", CType(CInt(_DropDownMarginLeft.Value + 10), Unit).ToString)
            writer.WriteStyleAttribute("margin-right", Me._DropDownMarginRight.ToString)
            writer.WriteStyleAttribute("height", _DropDownHeight.ToString)
            writer.WriteStyleAttribute("width", _DropDownWidth.ToString)
            writer.WriteStyleAttribute("overflow", "auto")
            writer.WriteStyleAttribute("display", "none")
            writer.WriteStyleAttribute("background-color", "#000000")
            ' The alpha filter takes the percentage directly, e.g. opacity=25 for the default.
            writer.WriteStyleAttribute("filter", "alpha(opacity=" & _ShadowOpacity.ToString & ")")
            ' CSS opacity needs a fraction, so the percentage is divided by 100 and written with
            ' the invariant culture. For example, 25 gives "0.25" and 0 gives "0".
            writer.WriteStyleAttribute("opacity", (_ShadowOpacity / 100).ToString("0.##", System.Globalization.CultureInfo.InvariantCulture))
            If _DisplayStyle = ThumbnailDisplayStyle.Absolute Then writer.WriteStyleAttribute("position", "absolute")
            writer.Write("'>")
        Else
            writer.Write(">")
        End If
        writer.Write("</div>")
    End Sub
#End Region

#Region " Supporing Rendering Methods "
    ''' <summary>
    ''' Produces a CSS border shorthand such as "Solid 1px #0000FF" when the getters supply their
    ''' defaults.
    ''' </summary>
    Private Function GetBorderSettings() As String
        ' Joins the script to help define the border settings
        Return BorderStyle.ToString & " " & BorderWidth.ToString & " " & ConvertColorToHEX(BorderColor)
    End Function

    ''' <summary>
    ''' Hex returns uppercase digits without leading zeros, so single-digit components are padded to
    ''' keep six digits: R=0, G=128, B=255 gives "0", "80" and "FF", which become "#0080FF". The
    ''' alpha component is ignored.
    ''' </summary>
    Private Function ConvertColorToHEX(ByVal ColorToConvert As Color) As String
        Dim sRed As String = Hex(ColorToConvert.R)
        Dim sGreen As String = Hex(ColorToConvert.G)
        Dim sBlue As String = Hex(ColorToConvert.B)

        If sRed.Length = 1 Then sRed = "0" & sRed
        If sGreen.Length = 1 Then sGreen = "0" & sGreen
        If sBlue.Length = 1 Then sBlue = "0" & sBlue

        Return "#" & sRed & sGreen & sBlue
    End Function
#End Region
#End Region
#End Region

#Region " Common Javascript Functions "
    ''' <summary>
    ''' Builds the shared client toggle function. An empty inline display counts as open: if the
    ''' panel is open, both DIVs are hidden and the show image is restored; otherwise the panel is
    ''' placed under the link, the shadow copies that position, both are shown and the hide image is
    ''' set. The server writes both DIVs with display none, so the first click opens them.
    ''' </summary>
    Private Function ShowHideDropDownScript() As String
        Dim sb As New StringBuilder(4096)

        sb.AppendLine("// Show and hides the drop down windows for a ThumbnailDropDownViewer control")
        sb.AppendLine("function ShowHideThumbNailDropDown(LinkID, DropDownID, ShadowID, LinkImageID, ShowImageURL, HideImageURL)")
        sb.AppendLine("{")
        sb.AppendLine("if(document.getElementById(DropDownID).style.display == '')")
        sb.AppendLine("{")
        sb.AppendLine("// Hide the drop down windows")
        sb.AppendLine("document.getElementById(DropDownID).style.display = 'none';")
        sb.AppendLine("document.getElementById(ShadowID).style.display = 'none';")

        sb.AppendLine("// Change the image")
        sb.AppendLine("if(document.getElementById(LinkImageID)) document.getElementById(LinkImageID).src = ShowImageURL;")
        sb.AppendLine("}")
        sb.AppendLine("else")
        sb.AppendLine("{")
        sb.AppendLine("// Set the position of the window")
        ' Top is the link's offsetTop plus its height plus 100, assigned as a bare number without
        ' a unit.
        sb.AppendLine("document.getElementById(DropDownID).style.top = document.getElementById(LinkID).offsetTop + document.getElementById(LinkID).offsetHeight + 100;")
        ' Sums offsetLeft up the offsetParent chain; when the chain ends, reading offsetLeft of a
        ' null parent throws, and the catch ends the loop with the total as the panel's left.
        sb.AppendLine("var nExit = 0;")
        sb.AppendLine("var oObject = document.getElementById(LinkID);")
        sb.AppendLine("var nLeft = parseInt(oObject.offsetLeft);")
        sb.AppendLine("while (nExit == 0)")
        sb.AppendLine("{")
        sb.AppendLine("try")
        sb.AppendLine("{")
        sb.AppendLine("nLeft = nLeft + parseInt(oObject.offsetParent.offsetLeft);")
        sb.AppendLine("oObject = oObject.offsetParent;")
        sb.AppendLine("}")
        sb.AppendLine("catch(e)")
        sb.AppendLine("{")
        sb.AppendLine("nExit = 1;")
        sb.AppendLine("}")
        sb.AppendLine("}")
        sb.AppendLine("document.getElementById(DropDownID).style.left = nLeft;")

        sb.AppendLine("// Set the shadow window position")
        ' The shadow takes the same top and left as the panel; its extra 10-pixel margins create
        ' the visible offset.
        sb.AppendLine("document.getElementById(ShadowID).style.top = document.getElementById(DropDownID).style.top;")
        sb.AppendLine("document.getElementById(ShadowID).style.left = document.getElementById(DropDownID).style.left;")

        sb.AppendLine("// Show the drop down windows")
        ' The shadow is shown before the panel.
        sb.AppendLine("document.getElementById(ShadowID).style.display = '';")
        sb.AppendLine("document.getElementById(DropDownID).style.display = '';")

        sb.AppendLine("// Change the image")
        sb.AppendLine("if(document.getElementById(LinkImageID)) document.getElementById(LinkImageID).src = HideImageURL;")
        sb.AppendLine("}")
        sb.AppendLine("}")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds the per-control popup function named by _ViewLargerImageName. It opens URLPage with
    ''' vname and index query values, so the target page can read the item collection from session
    ''' under vname and select the item by index. The fixed window name 'ViewLargerImage_Window'
    ''' makes later clicks load into the same window.
    ''' </summary>
    Private Function ViewLargerImageScript() As String
        Dim sb As New StringBuilder(4096)
        Dim sFeatures As String = ""

        ' Popup window function
        sb.AppendLine("function " & _ViewLargerImageName & "(URLPage, SessionName, Index)")
        sb.AppendLine("   {")

        ' Set the options for the new window
        sFeatures = "width=" & _PopupWindowWidth
        sFeatures &= ", height=" & _PopupWindowHeight
        ' CInt of a Boolean in Visual Basic yields -1 for True and 0 for False, so the defaults
        ' give "width=640, height=480, resizable=-1, scrollbars=0, menubar=0, toolbar=0,
        ' status=0".
        sFeatures &= ", resizable=" & CInt(_PopupResizable).ToString
        sFeatures &= ", scrollbars=" & CInt(_ShowPopupScrollbars).ToString
        sFeatures &= ", menubar=" & CInt(_ShowPopupMenuBar).ToString
        sFeatures &= ", toolbar=" & CInt(_ShowPopupToolbar).ToString
        sFeatures &= ", status=" & CInt(_ShowPopupStatus).ToString

        sb.AppendLine("window.open(URLPage + '?vname=' + SessionName + '&index=' + Index,'ViewLargerImage_Window','" & sFeatures & "');")

        sb.AppendLine("   }")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Wraps only the toggle function in a script block; it holds no per-control values, so Load
    ''' registers it once per page under a fixed key.
    ''' </summary>
    Private Function GenerateCommonJavascriptFunctions() As String
        Dim sb As New StringBuilder(4096)

        ' Show/Hide Function
        sb.AppendLine("<script language='javascript'>")
        sb.AppendLine(ShowHideDropDownScript)


        sb.AppendLine("</script>")

        Return sb.ToString
    End Function
#End Region

#Region " Unique Javascript Functions "
    ''' <summary>
    ''' Always returns a script block; when the functions are overridden the block is empty, leaving
    ''' the page to define a function with the name that ViewLargerImageFunction reports.
    ''' </summary>
    Private Function GenerateUniqueJavascriptFunctions() As String
        Dim sb As New StringBuilder(4096)

        sb.AppendLine("<script language='javascript'>")
        If _OverrideJavascriptFunctions = False Then
            sb.AppendLine(ViewLargerImageScript)
        End If
        sb.AppendLine("</script>")

        Return sb.ToString
    End Function
#End Region

#Region " Control Events "
    ''' <summary>
    ''' Runs before rendering and fixes the popup function name the render methods use; it reads
    ''' Me.ID, so a control created in code needs its ID set before Load.
    ''' </summary>
    Private Sub DropDownThumbNailViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Added to allow dynamic page coding
        If _OverrideJavascriptFunctions = False Then
            _ViewLargerImageName = Me.ID & "_ViewLargerImage"
        Else
            _ViewLargerImageName = "ViewLargerImage"
        End If

        ' Register the common javascript
        If Me.Page.ClientScript.IsClientScriptBlockRegistered("CommonThumbnailViewerMethods") = False Then
            Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "CommonThumbnailViewerMethods", GenerateCommonJavascriptFunctions)
        End If

        ' Register the unique javascript
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, Me.ID & "_Scripts", GenerateUniqueJavascriptFunctions)

        ' Register the thumbnail item collection within session
        Try
            ' Any exception while removing an earlier entry is swallowed, so loading continues to
            ' the Add below.
            Me.Page.Session.Remove(SessionVariableName)
        Catch ex As Exception

        End Try

        ' Stores the control's own Items collection under SessionVariableName on every load, so
        ' the popup page reads the items registered by the latest request.
        Me.Page.Session.Add(SessionVariableName, Items)

    End Sub
#End Region

End Class
End Namespace
