Imports J2.J2_Lib.Filter_Helper
Imports Transaction_Item_Loc_Qtys_PI

Public Class LayoutTests
    <Fact>
    Public Sub The_header_toggle_hides_the_list_and_the_form_remembers_it()
        ' All three forms share this name, so the value one form leaves in its registry key is
        ' read by the next. The Guid keeps values from earlier runs out.
        Dim FormName = "Test " & Guid.NewGuid.ToString("N")
        Dim ListShown = True
        ' Shows, hides, shows again: each new form restores what the last click left.
        For Each Click In {True, True, False}
            Dim oHost As New Host()
            oHost.Form.Name = FormName
            ' Disposing the form at the end of each pass closes it before the next host is
            ' created.
            Using oHost.Show()
                Dim Header = CType(oHost.Find("UcShowHideLine1"), J2.ucShowHideLine)
                Assert.Equal(oHost.Plugin.AboutFullName, Header.HeaderText)
                Assert.Equal(ListShown, oHost.List.Visible)
                If Click Then
                    ' Controls(0) is the toggle button, which is the only control ucShowHideLine
                    ' adds.
                    CType(Header.Controls(0), Button).PerformClick()
                    ListShown = Not ListShown
                    Assert.Equal(ListShown, oHost.List.Visible)
                End If
            End Using
        Next
    End Sub

    <Fact>
    Public Sub The_list_height_comes_from_the_settings()
        Dim oHost As New Host(New clsPluginSettings With {.Height = 150})
        Using oHost.Show()
            ' IntegralHeight leaves out a part row.
            Assert.InRange(oHost.List.Height, 150 - oHost.List.ItemHeight, 150)
        End Using
        Dim Settings As New clsPluginSettings
        For Each Code In {"MAIN", "SHOP", "VAN", "YARD"}
            Settings.LocationCodeList.Add(New StringValue With {.Value = Code})
        Next
        oHost = New Host(Settings)
        Using oHost.Show()
            ' Height is 0 here, so the list should be sized to the four codes, which is at least
            ' four rows and less than five. The list stays empty because no line has been chosen.
            Assert.InRange(oHost.List.Height, 4 * oHost.List.ItemHeight, 5 * oHost.List.ItemHeight - 1)
            Assert.Empty(oHost.List.Items)
        End Using
    End Sub
End Class
