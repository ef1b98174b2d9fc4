Imports IBS_DAL
Imports Transaction_Item_Loc_Qtys_PI

Public Class PluginTests
    <Fact>
    Public Sub The_identity_comes_from_the_code_the_assembly_and_the_stored_settings()
        ' These settings are stored as XML, and the plug-in must get Enabled and SortOrder from
        ' them through SettingsAction rather than from its defaults.
        Dim oHost As New Host(New clsPluginSettings With {.Enabled = False, .SortOrder = 7})
        Dim DLL = GetType(ucItemInfo).Assembly
        With oHost.Plugin
            Assert.Equal("Transaction Item : Location Qtys", .Name)
            Assert.Equal("GUI for Transaction Item : Location Qtys", .ToolTipText)
            Assert.Equal(Guid.Parse("72122462-183f-4532-a0ab-89f5f564a63f"), .UID)
            Assert.Equal(16, .Logo.Width)
            ' DLLFile, AboutVersion and AboutDate are all expected to come from the plug-in's own
            ' assembly file.
            Assert.Equal(DLL.Location, .DLLFile)
            Assert.Equal(DLL.GetName.Version, .AboutVersion)
            Assert.Equal(IO.File.GetLastWriteTime(DLL.Location), .AboutDate)
            Assert.False(.Enabled)
            Assert.Equal(7, .SortOrder)
        End With
        ' A new Host stores an empty string, so the defaults apply, and in them Enabled is True.
        Assert.True(New Host().Plugin.Enabled) ' nothing stored yet
    End Sub

    <Fact>
    Public Sub The_panel_shows_in_the_transaction_types_that_the_settings_name()
        Dim Types = {(enumLedger.SalesLedger, enumSubLedger.InvoiceSubLedger, "ShowInSalesTransactions"),
                     (enumLedger.SalesLedger, enumSubLedger.DeliverySubLedger, "ShowInSalesDeliveryTransactions"),
                     (enumLedger.SalesLedger, enumSubLedger.OrderSubLedger, "ShowInSalesOrderTransactions"),
                     (enumLedger.PurchaseLedger, enumSubLedger.InvoiceSubLedger, "ShowInPurchaseTransactions"),
                     (enumLedger.PurchaseLedger, enumSubLedger.DeliverySubLedger, "ShowInPurchaseDeliveryTransactions"),
                     (enumLedger.PurchaseLedger, enumSubLedger.OrderSubLedger, "ShowInPurchaseOrderTransactions")}
        For Each Hidden In Types
            Dim Settings As New clsPluginSettings
            ' CallByName sets the Boolean named in the tuple to False by late binding. This turns
            ' off exactly one of the six transaction types.
            CallByName(Settings, Hidden.Item3, CallType.Let, False)
            Dim oPlugin = New Host(Settings).Plugin
            For Each T In Types
                ' Only the type whose setting was turned off gives False; the other five give
                ' True.
                Assert.Equal(T.Item3 <> Hidden.Item3, oPlugin.ShowUserControl(T.Item1, T.Item2))
            Next
            ' The values 2 and 3 lie outside the enums, and for them the panel is expected to stay
            ' hidden.
            Assert.False(oPlugin.ShowUserControl(CType(2, enumLedger), enumSubLedger.InvoiceSubLedger))
            Assert.False(oPlugin.ShowUserControl(enumLedger.SalesLedger, CType(3, enumSubLedger)))
        Next
    End Sub

    <Fact>
    Public Sub EditSettings_writes_the_changed_settings_back_unless_cancelled()
        ' With Cancel False, the handler clears e.Cancel, which should cause one write with Height
        ' 150. With Cancel True, nothing is written, and the stored empty string still gives the
        ' default Height of 0.
        For Each Cancel In {False, True}
            Dim oHost As New Host()
            AddHandler oHost.Plugin.PropertyGridSettings, Sub(sender, e)
                                                                CType(sender, clsPluginSettings).Height = 150
                                                                If Not Cancel Then e.Cancel = False
                                                            End Sub
            oHost.Plugin.EditSettings()
            Assert.Equal(If(Cancel, 0, 1), oHost.Puts)
            Assert.Equal(If(Cancel, 0, 150), clsPluginSettings.DeserializeFromXML(oHost.Stored).Height)
        Next
    End Sub

    <Fact>
    Public Sub Missing_settings_throw_and_a_failed_refresh_is_logged()
        ' A plug-in with no SettingsAction handler must throw as soon as a setting-based property
        ' such as Enabled is read.
        Assert.Equal("Event 'SettingsAction' is not handled!", Assert.Throws(Of Exception)(Function() New ucItemInfo().Enabled).Message)
        ' With Stored set to Nothing, the handler answers with Nothing, and reading SortOrder must
        ' throw.
        Dim oHost As New Host With {.Stored = Nothing}
        Assert.Equal("Could not get Settigns for this Plugin!", Assert.Throws(Of Exception)(Function() oHost.Plugin.SortOrder).Message)

        ' The Guid gives a file name that does not exist. UpdateItem must not throw, and must
        ' instead append an error that names the path to J2Errors.log in the temp folder. The next
        ' Host constructor sets DataFile back.
        Dim Missing = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".xml")
        ApplicationLibrary.DataFile = Missing
        oHost.Plugin.UpdateItem(Host.Line(New Stock With {.StkCode = "BOLT10"}), EventArgs.Empty)
        Assert.Contains(Missing, IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetTempPath(), "J2Errors.log")))
    End Sub
End Class
