''' <summary>
''' A LINE entity read from a DXF file.
''' </summary>
Public Class clsDXFLine
    ''' <summary>
    ''' Layer name from the line after group code 8; the importer compares it with the layer table's
    ''' names to pick a colour.
    ''' </summary>
    Private myLayer As String
    ''' <summary>
    ''' Keeps its default value when no layer matches and the entity gives no colour of its own.
    ''' </summary>
    Private myColor As System.Drawing.Color
    ''' <summary>
    ''' Start point in the file's own units and axes; the importer divides by 1000 and maps (x, y,
    ''' z) to (x, z, -y) when sketching.
    ''' </summary>
    Private myX1 As Double
    Private myY1 As Double
    Private myZ1 As Double
    ''' <summary>
    ''' End point, held the same way as the start point.
    ''' </summary>
    Private myX2 As Double
    Private myY2 As Double
    Private myZ2 As Double

    Public Property Layer() As String
        Get
            Return myLayer
        End Get
        Set(ByVal value As String)
            myLayer = value
        End Set
    End Property

    Public Property Color() As System.Drawing.Color
        Get
            Return myColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            myColor = value
        End Set
    End Property

    Public Property X1() As Double
        Get
            Return myX1
        End Get
        Set(ByVal value As Double)
            myX1 = value
        End Set
    End Property

    Public Property Y1() As Double
        Get
            Return myY1
        End Get
        Set(ByVal value As Double)
            myY1 = value
        End Set
    End Property

    Public Property Z1() As Double
        Get
            Return myZ1
        End Get
        Set(ByVal value As Double)
            myZ1 = value
        End Set
    End Property

    Public Property X2() As Double
        Get
            Return myX2
        End Get
        Set(ByVal value As Double)
            myX2 = value
        End Set
    End Property

    Public Property Y2() As Double
        Get
            Return myY2
        End Get
        Set(ByVal value As Double)
            myY2 = value
        End Set
    End Property

    Public Property Z2() As Double
        Get
            Return myZ2
        End Get
        Set(ByVal value As Double)
            myZ2 = value
        End Set
    End Property

    ''' <summary>
    ''' All fields are filled through the property setters while an entity is parsed.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
