Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>005's WebProductOverviewDto in 039's page editor: the seeded product overview part 2702 of page 2701 holds a
''' product list element (class 74, DisplayList 1): the editor lists the part's products with their positions on the
''' web (as WebProductOverview.ashx stores them), in the public page's order (udsp_PROD_Data_WebProductOverview_GetListIDs).</summary>
Public Class Part_005_ProductList_Tests

    <Fact>
    Public Sub The_editor_lists_the_parts_products_with_their_positions_in_the_public_order()
        Dim client = Admin()
        Dim publicOrder As New List(Of String)
        Using cn As New SqlConnection(Dsn), cmd As New SqlCommand("EXEC udsp_PROD_Data_WebProductOverview_GetListIDs 2, 2702, 0, 1, '', 1", cn)
            cn.Open()
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    publicOrder.Add(rd(0).ToString())
                End While
            End Using
        End Using
        Try
            client.PostAsync(Tool & "WebProductOverview.ashx", New StringContent("[{""ObjWebId"":2,""ObjPartId"":2702,""ProductId"":2,""Position"":7}]")).Wait()
            Dim rows = Regex.Matches(Html(Send(client, "page.aspx?page_id=2701")), "data-prod-id='(\d+)' data-prod-pos='(\d*)'").Cast(Of Match)()
            Assert.Equal(String.Join(",", publicOrder), String.Join(",", rows.Select(Function(m) m.Groups(1).Value)))
            Assert.Equal("7", rows.Single(Function(m) m.Groups(1).Value = "2").Groups(2).Value)
            Assert.Equal("", rows.Single(Function(m) m.Groups(1).Value = "1").Groups(2).Value)
        Finally
            Scalar("DELETE FROM PROD_Data_WebProductOverview WHERE ObjPartId = 2702")
        End Try
    End Sub
End Class
