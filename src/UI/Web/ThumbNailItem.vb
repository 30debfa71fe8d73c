Imports System.ComponentModel

Namespace UI.Web

    ''' <summary>
    ''' How a DropDownThumbnailViewer lays out its items.
    ''' </summary>
    Public Enum ThumbnailDisplayDirection
        Vertical = 0
        Horizontal = 1
    End Enum

    ''' <summary>
    ''' Whether the drop-down window of a DropDownThumbnailViewer floats over the page (Absolute)
    ''' or opens within the page's flow (Inline).
    ''' </summary>
    Public Enum ThumbnailDisplayStyle
        Absolute = 0
        Inline = 1
    End Enum

    ''' <summary>
    ''' What clicking an item's view link does: open DefaultLinkURL in the popup window (with the
    ''' session name and index of the item), or run DefaultLinkURL as the click script itself.
    ''' </summary>
    Public Enum ThumbnailDefaultLinkBehavior
        WrapInJavascriptFunction = 0
        UseURLAsScript = 1
    End Enum

    ''' <summary>
    ''' An item of a DropDownThumbnailViewer: its thumbnail, title, view link and description; the
    ''' larger image (FullImageURL) is for the page that the view link opens.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class ThumbNailItem
        Public Property Title As String = ""
        Public Property TitleCssClass As String = ""
        Public Property Description As String = ""
        Public Property DescriptionCssClass As String = ""
        Public Property ThumbNailImageURL As String = ""
        Public Property FullImageURL As String = ""
        Public Property ViewImageText As String = "View Larger Image"
        Public Property ViewImageTextCssClass As String = ""
        Public Property ViewImageTextHoverCssClass As String = ""
        ''' <summary>
        ''' A click script used instead of the viewer's default link.
        ''' </summary>
        Public Property LinkOverride As String = ""
    End Class

    Public Class ThumbNailItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ThumbNailItem)
    End Class

End Namespace
