''' <summary>
''' This class is use to retrieve embedded image resources.
''' </summary>
''' <remarks>
''' We would rather use the Properties.Resources class to
''' store our images, but the .NET 7.x Designer is unable
''' to 'peer' into this shared project to embed the images
''' we want to add.
''' </remarks>
Friend Class Images
    ''' <summary>
    ''' Cache of decoded bitmaps keyed by manifest resource name, so each image is read from the
    ''' assembly once and the same instance is returned afterwards.
    ''' </summary>
    Private Shared _Images As New Dictionary(Of String, Bitmap)

#Region " Constructor "
    ''' <summary>
    ''' Private Ctor
    ''' </summary>
    ''' <remarks>
    ''' Do not allow instantiation of this class.
    ''' </remarks>
    Private Sub New()
    End Sub
#End Region
#Region " Image Properties "
    Public Shared ReadOnly Property Checked() As Bitmap
        Get
            Return GetImage("VelmeNex.StrataFrame.Checked.png")
        End Get
    End Property
    Public Shared ReadOnly Property Intermediate() As Bitmap
        Get
            Return GetImage("VelmeNex.StrataFrame.Intermediate.png")
        End Get
    End Property
    Public Shared ReadOnly Property Unchecked() As Bitmap
        Get
            ' Note the .bmp extension here, unlike the two .png resources above; the name must
            ' match the embedded file exactly.
            Return GetImage("VelmeNex.StrataFrame.Unchecked.bmp")
        End Get
    End Property
#End Region
#Region " Helper Functions "
    ''' <summary>
    ''' Checks the cache first. On a miss it reads the embedded stream, stores the bitmap, and
    ''' returns the stored instance.
    ''' </summary>
    Private Shared Function GetImage(ByVal Name As String) As Bitmap
        Dim bmp As Bitmap = Nothing
        If _Images.TryGetValue(Name, bmp) = True Then
            Return bmp
        Else
            ' The name must be the full manifest resource name, including the namespace prefix and
            ' the file extension.
            _Images.Add(Name, CType(Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(Name)), Bitmap))
            Return _Images(Name)
        End If

    End Function
#End Region

End Class
