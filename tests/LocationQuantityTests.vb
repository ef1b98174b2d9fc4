Imports IBS_DAL
Imports J2.J2_Lib.Filter_Helper
Imports Transaction_Item_Loc_Qtys_PI

Public Class LocationQuantityTests
    Private Shared Function Rows(oHost As Host) As String()
        ' The items are read by late binding. Each row becomes location code, description and
        ' quantity separated by spaces, for example "VAN Delivery van 3".
        Return oHost.List.Items.Cast(Of Object).Select(Function(LQ) String.Format("{0} {1} {2}", LQ.LQLocCode, LQ.LocDesc, LQ.LQQty)).ToArray
    End Function

    <Fact>
    Public Sub A_stock_item_lists_its_quantity_in_each_location_once()
        Dim oHost As New Host()
        Using oHost.Show()
            oHost.Plugin.UpdateItem(Host.Line(New Stock With {.StkCode = "BOLT10"}), EventArgs.Empty)
            ' The rows may arrive after UpdateItem returns, so the test pumps messages until some
            ' appear.
            Host.WaitFor(Function() oHost.List.Items.Count > 0)
            Assert.Equal({"MAIN Main warehouse 120.456", "SHOP Shop floor 15.5", "VAN Delivery van 3"}, Rows(oHost))
            ' The same item again does not query again.
            oHost.List.Items.Clear()
            oHost.Plugin.UpdateItem(Host.Line(New Stock With {.StkCode = "BOLT10"}), EventArgs.Empty)
            ' A short wait is enough to reveal a refill. The list staying empty shows that the
            ' same stock code is not queried a second time.
            Host.WaitFor(Function() oHost.List.Items.Count > 0, 0.3)
            Assert.Empty(oHost.List.Items)
        End Using
    End Sub

    <Fact>
    Public Sub The_settings_location_codes_limit_the_rows_whatever_their_case()
        Dim Settings As New clsPluginSettings
        ' The lower-case codes still match MAIN and VAN, and SHOP is left out. The result lists
        ' MAIN first even though the settings list van first.
        Settings.LocationCodeList.AddRange({New StringValue With {.Value = "van"}, New StringValue With {.Value = "main"}})
        Dim oHost As New Host(Settings)
        Using oHost.Show()
            oHost.Plugin.UpdateItem(Host.Line(New Stock With {.StkCode = "BOLT10"}), EventArgs.Empty)
            Host.WaitFor(Function() oHost.List.Items.Count > 0)
            Assert.Equal({"MAIN Main warehouse 120.456", "VAN Delivery van 3"}, Rows(oHost))
        End Using
    End Sub

    <Fact>
    Public Sub A_non_stock_line_or_no_line_empties_the_list()
        Dim oHost As New Host()
        Using oHost.Show()
            ' Each pass first fills the list with NUT10's two rows, so that the emptying can be
            ' seen. It then passes a non-stock line, and on the next pass Nothing. No wait
            ' follows, so the list must already be empty when UpdateItem returns.
            For Each oLine In {Host.Line(New NonStockItem), Nothing}
                oHost.Plugin.UpdateItem(Host.Line(New Stock With {.StkCode = "NUT10"}), EventArgs.Empty)
                Host.WaitFor(Function() oHost.List.Items.Count > 0)
                Assert.Equal(2, oHost.List.Items.Count)
                oHost.Plugin.UpdateItem(oLine, EventArgs.Empty)
                Assert.Empty(oHost.List.Items)
            Next
        End Using
    End Sub
End Class
