''' <summary>
''' Carries one entry of a product overview list. It links the overview, web object, part and
''' product ids together with the product's number, name and optional position. It holds no logic,
''' only properties backed by private fields.
''' </summary>
Public Class ProductListDto

  Public Sub New()
  End Sub

  Private mWebProductOverviewId As Integer
  Public Property WebProductOverviewId() As Integer
    Get
      Return mWebProductOverviewId
    End Get
    Set(ByVal value As Integer)
      mWebProductOverviewId = value
    End Set
  End Property
  Private mObjWebId As Integer
  Public Property ObjWebId() As Integer
    Get
      Return mObjWebId
    End Get
    Set(ByVal value As Integer)
      mObjWebId = value
    End Set
  End Property
  Private mObjPartId As Integer
  Public Property ObjPartId() As Integer
    Get
      Return mObjPartId
    End Get
    Set(ByVal value As Integer)
      mObjPartId = value
    End Set
  End Property
  Private mProductId As Integer
  Public Property ProductId() As Integer
    Get
      Return mProductId
    End Get
    Set(ByVal value As Integer)
      mProductId = value
    End Set
  End Property
  Private mProductNr As String
  Public Property ProductNr() As String
    Get
      Return mProductNr
    End Get
    Set(ByVal value As String)
      mProductNr = value
    End Set
  End Property
  Private mProductName As String
  Public Property ProductName() As String
    Get
      Return mProductName
    End Get
    Set(ByVal value As String)
      mProductName = value
    End Set
  End Property
  ''' <summary>
  ''' Position is nullable, so Nothing means no position was given, which is different from a
  ''' position of 0.
  ''' </summary>
  Private mPosition As Nullable(Of Integer)
  Public Property Position() As Nullable(Of Integer)
    Get
      Return mPosition
    End Get
    Set(ByVal value As Nullable(Of Integer))
      mPosition = value
    End Set
  End Property

End Class
