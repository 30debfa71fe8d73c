Imports System.Web
Imports System.Web.UI
Imports VelmeNex.StrataFrame.Business

Namespace UI.Web

    ''' <summary>
    ''' A page that holds business objects by name (BasePage).
    ''' </summary>
    Public Interface IBasePage
        Function GetBusinessObject(ByVal Name As String) As BusinessLayer
        Function GetBusinessObjectNames() As String()
    End Interface

    ''' <summary>
    ''' The markup that a bound control in error writes right after itself: the page's ErrorIcon
    ''' and the control's ErrorMessage, in the page's CustomErrorClass (or a red frame when the page
    ''' names no class).
    ''' </summary>
    Public NotInheritable Class BrokenRuleRenderer

        Private Sub New()
        End Sub

        Public Shared Function RenderBrokenRule(ByVal control As IWebBusinessBindable) As String
            Dim Ctl As Control = TryCast(control, Control)
            Dim Page As BasePage = If(Ctl Is Nothing, Nothing, TryCast(Ctl.Page, BasePage))
            Dim Message As String = If(control.ErrorMessage, "")
            Dim Icon As String = If(Page Is Nothing, "", Page.ErrorIcon)
            Dim IconSize As Size = If(Page Is Nothing, New Size(16, 16), Page.IconSize)
            Dim CssClass As String = If(Page Is Nothing, "", Page.CustomErrorClass)

            Dim Markup As New Text.StringBuilder("<span")
            If Ctl IsNot Nothing AndAlso Not String.IsNullOrEmpty(Ctl.ID) Then Markup.Append(" id=""" & Ctl.ClientID & "_BrokenRule""")
            If CssClass.Length > 0 Then
                Markup.Append(" class=""" & HttpUtility.HtmlAttributeEncode(CssClass) & """")
            Else
                ' Internet Explorer draws the frame of an inline box one pixel lower and taller
                ' than other browsers; it gets no vertical padding, unless the page says otherwise.
                Dim Padding As String = If(IsInternetExplorer(Page), "0px 3px", "1px 3px")
                Markup.Append(" style=""color:#c00;border:1px solid #c00;padding:" & Padding & ";margin-left:4px;white-space:nowrap""")
            End If
            Markup.Append(" title=""" & HttpUtility.HtmlAttributeEncode(Message) & """>")
            If Icon.Length > 0 Then
                If Icon.StartsWith("~/") AndAlso Ctl IsNot Nothing Then Icon = Ctl.ResolveUrl(Icon)
                Markup.Append("<img src=""" & HttpUtility.HtmlAttributeEncode(Icon) & """ width=""" & IconSize.Width & """ height=""" & IconSize.Height & """ alt="""" style=""vertical-align:middle;border:0"" />&nbsp;")
            End If
            Markup.Append(HttpUtility.HtmlEncode(Message))
            Markup.Append("</span>")
            Return Markup.ToString()
        End Function

        Private Shared Function IsInternetExplorer(ByVal page As BasePage) As Boolean
            If page Is Nothing OrElse Not page.RenderIEBrokenRuleDifferent OrElse HttpContext.Current Is Nothing Then Return False
            Dim Browser As HttpBrowserCapabilities = HttpContext.Current.Request.Browser
            Return Browser IsNot Nothing AndAlso (Browser.Browser = "IE" OrElse Browser.Browser = "InternetExplorer")
        End Function

    End Class

    ''' <summary>
    ''' Raised for each row the web ListView builds, with the business object on that row: the
    ''' handler sets the texts of the Literal columns (Values), and may give the row a CssClass,
    ''' colors, or an image put before the first cell's text.
    ''' </summary>
    Public Class RowPopulatingEventArgs
        Inherits EventArgs

        Private ReadOnly _Values As ListViewPopulationColumnValueCollection
        Private ReadOnly _BusinessObject As BusinessLayer

        Public Sub New(ByVal values As ListViewPopulationColumnValueCollection, ByVal businessObject As BusinessLayer)
            _Values = values
            _BusinessObject = businessObject
        End Sub

        Public ReadOnly Property Values As ListViewPopulationColumnValueCollection
            Get
                Return _Values
            End Get
        End Property

        Public ReadOnly Property BusinessObject As BusinessLayer
            Get
                Return _BusinessObject
            End Get
        End Property

        Public Property CssClass As String = ""
        Public Property ImageUrl As String = ""
        Public Property RowForeColor As Color = Color.Empty
        Public Property RowBackColor As Color = Color.Empty

    End Class

End Namespace

Namespace Tools

    ''' <summary>
    ''' Finds types by name for the web list controls: a page implements it to resolve the types of
    ''' its own site (business objects, enumerations) and to give its compilation section, whose
    ''' assemblies are searched next.
    ''' </summary>
    Public Interface ITypeResolver
        Function ResolveType(ByVal typeName As String) As Type
        Function GetCompilationSection() As System.Web.Configuration.CompilationSection
    End Interface

End Namespace
