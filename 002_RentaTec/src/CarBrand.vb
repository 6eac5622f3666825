''' <summary>
''' Which fields are set depends on the source: GetCarBrandsClean fills BrandTxt and BrandLordevanCode,
''' GetCarBrands adds BmrkKode for table 017 rows and BrandCode for table 027 rows. Unset fields
''' stay Nothing.
''' </summary>
Public Class CarBrand

    Private _brandCode As String
    Private _brandTxt As String
    Private _brandLordevanCode As String
    Private _bmrkkode As String

    Public Sub New()

    End Sub
    Public Sub New(ByVal carBrandCode As String, ByVal carBrandTxt As String, ByVal carBrandLordevanCode As String)
        _brandCode = carBrandCode
        _brandTxt = carBrandTxt
        _brandLordevanCode = carBrandLordevanCode
    End Sub

    Public Property BmrkKode() As String
        Get
            Return Me._bmrkkode
        End Get
        Set(ByVal value As String)
            Me._bmrkkode = value
        End Set
    End Property
    Public Property BrandCode() As String
        Get
            Return Me._brandCode
        End Get
        Set(ByVal value As String)
            Me._brandCode = value
        End Set
    End Property

    Public Property BrandTxt() As String
        Get
            Return Me._brandTxt
        End Get
        Set(ByVal value As String)
            Me._brandTxt = value
        End Set
    End Property

    Public Property BrandLordevanCode() As String
        Get
            Return Me._brandLordevanCode
        End Get
        Set(ByVal value As String)
            Me._brandLordevanCode = value
        End Set
    End Property

End Class
