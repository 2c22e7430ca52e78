''' <summary>
''' Renders the HTML form field for a product value kept in the inherited Properties collection, and
''' parses product strings of the form "Nr|Name". Product.MaskBox builds the field name from the
''' container id and its own Id. A boolean setting then picks one of two outputs: read-only text
''' boxes filled from the "Options" property through ProductDto, or a drop-down list read from the
''' database. ProductCategory only holds the parent page and container references and adds no
''' behaviour.
''' </summary>
Public Class Product
  Inherits Obj
Private _mParentPageObjects As Pages
      Private mParentContainer As Container
      Property ParentPageObjects() As Pages
          Get
              Return _mParentPageObjects
          End Get
          Set(ByVal value As Pages)
              _mParentPageObjects = value
          End Set
      End Property
      Property ParentContainer() As Container
          Get
              Return mParentContainer
          End Get
          Set(ByVal value As Container)
              mParentContainer = value
          End Set
      End Property
  Public Sub New()
    MyBase.New()
  End Sub

''' <summary>
''' The field name depends on the container: with Id 5, containerId 0 gives "Id5" and containerId 3
''' gives "CT3XId5". The nr_, name_ and txt_ inputs reuse that name as a suffix.
''' </summary>
Public Function MaskBox(ByVal containerId As Integer) As String
  Dim name As String
  If containerId = 0 Then
      name = "Id" & Me.Id
  Else
      name = "CT" & containerId & "XId" & Me.Id
  End If

  Dim useProductVariant As Boolean = Utility.GetSettingValueBoolean("PROD_ProductVariant")
  If useProductVariant Then
      ' The "Options" property is expected to hold "Nr|Name". Any other shape leaves the
      ' ProductDto's Nr and Name as Nothing, so those boxes come out empty.
      Dim product = New ProductDto(Properties("Options").Value)
      Dim style As String = "<style>.x-product { background: #EFEFEF; color: #696969; } </style>"
      ' The markup begins and ends inside an open table cell, so the caller must place it within a
      ' table row. The hidden txt_ field repeats the "Nr|Name" pair in the same format that
      ' ProductDto.Parse reads.
      Return String.Format("<input type='text' class='x-product box' value='{1}' name='{0}' readonly='readonly' /></td></tr>" &
                           "<tr><td class='FieldCaption'>Product-Nr.</td><td><input name='nr_{0}' type='text' size='50' class='x-product box' value='{2}' readonly='readonly' /></td></tr>" &
                            "<tr><td class='FieldCaption'>Product-Name</td><td><input name='name_{0}' type='text' size='50' class='x-product box' value='{3}' readonly='readonly' />" &
                           "<tr><td class='FieldCaption'></td><td><a data-target-id='{0}' class='x-product-select' href='javascript:void(0)'>Produkt auswählen</a></td></tr>" &
                           "<input type='hidden' value='{2}|{3}' name='txt_{0}' /></td></tr>", name, System.Net.WebUtility.HtmlEncode(Properties("Value").Value), System.Net.WebUtility.HtmlEncode(product.Nr), System.Net.WebUtility.HtmlEncode(product.Name))

  Else
      ' Each row the procedure returns for the current language becomes one option. The leading
      ' empty option lets the field stay unset.
      Dim reader As SqlClient.SqlDataReader = Utility.getReader(String.Format("udsp_PROD_Select_Product 0, {0}", LanguageCode))
      Dim optionText As String = "<option value=""""></option>" & vbCrLf
      Dim selectedText As String = ""
      Do While reader.Read
          ' The match compares the id as text against "Value", so "12" selects the row whose id is
          ' 12.
          If reader("PROD_base_Product_id").ToString = Properties("Value").Value Then
              selectedText = "selected=""selected"""
          Else
              selectedText = ""
          End If
          ' The option value is the product id, and the label reads "id - product_nr", for example
          ' "12 - A-100".
          optionText &= String.Format("<option value=""{0}"" {3}>{0} - {1}</option>{2}", reader("PROD_base_Product_id"), reader("product_nr"), vbCrLf, selectedText)
      Loop
      reader.Close()
      Return "<select name=""" & name & """ >" & optionText & "</select>"
  End If
End Function

End Class

Public Class ProductDto
      Property Id As Integer
      Property Nr As String
      Property Name As String
      Public Sub New(ByVal str As String)
          Parse(str)
  End Sub

      Public Sub Parse(ByVal str As String)
          ' Only a string with exactly two parts sets the fields: "4711|Widget" gives Nr "4711"
          ' and Name "Widget". An empty string or "a|b|c" leaves both unchanged, and Id is never
          ' assigned here.
          If Not String.IsNullOrEmpty(str) Then
              Dim items = str.Split("|".ToCharArray())
              If items.Count = 2 Then
                  Nr = items(0)
                  Name = items(1)
              End If
          End If
      End Sub

      Overloads Function ToString() As String
          Return ""
      End Function
  End Class

  Public Class ProductCategory
  Inherits Obj
  Private _parentPageObjects As Pages
      Private _parentContainer As Container
      Property ParentPageObjects() As Pages
          Get
              Return _parentPageObjects
          End Get
          Set(ByVal value As Pages)
              _parentPageObjects = value
          End Set
      End Property
      Property ParentContainer() As Container
          Get
              Return _parentContainer
          End Get
          Set(ByVal value As Container)
              _parentContainer = value
          End Set
      End Property
  Public Sub New()

End Sub
End Class
