' The host program's part, in short: it opens a transaction form with the plug-in's panel.
' Arguments: [ledger] [sub-ledger] [data file], by default SalesLedger InvoiceSubLedger and
' sample-data.xml beside the program.
Imports System.ComponentModel
Imports System.IO
Imports IBS_DAL
Imports J2
Imports J2.J2_Lib
Imports Transaction_Item_Loc_Qtys_PI

''' <summary>
''' Main builds the form in a fixed order. It sets the shared state, then the transaction lines,
''' then the plug-in's handlers and the controls, and then it runs the message loop until the form
''' closes.
''' </summary>
Module Program
    ''' <summary>
    ''' Both the default data file and the settings files are resolved against the program's folder,
    ''' so the working directory the program is started from does not matter.
    ''' </summary>
    Private ReadOnly AppFolder As String = AppDomain.CurrentDomain.BaseDirectory

    <STAThread>
    Sub Main(args As String())
        ' oApp is Nothing until this line runs, and the form caption further down reads
        ' oApp.AppName, so it must be set first.
        oApp = New clsApp With {.AppName = "Example host"}
        ApplicationLibrary.DataFile = If(args.Length > 2, args(2), Path.Combine(AppFolder, "sample-data.xml"))
        ' Enum.Parse is case-sensitive and throws for a name that enumLedger lacks. It also
        ' accepts numeric text, so "1" gives PurchaseLedger.
        Dim Ledger As enumLedger = If(args.Length > 0, [Enum].Parse(GetType(enumLedger), args(0)), enumLedger.SalesLedger)
        Dim SubLedger As enumSubLedger = If(args.Length > 1, [Enum].Parse(GetType(enumSubLedger), args(1)), enumSubLedger.InvoiceSubLedger)

        Dim oTransaction As New Transaction2
        ' Each stock code in the data file gets one line, whatever the number of locations holding
        ' it. For example, three LocationQuantity rows for BOLT10 give a single BOLT10 line.
        For Each StkCode In ApplicationLibrary.fGetDataConnection(False).LocationQuantities.Select(Function(x) x.LQStkCode).Distinct
            oTransaction.TransactionLines.Add(New Item With {.ItemObject = New Stock With {.StkCode = StkCode}})
        Next
        ' The extra line without stock lets the panel's handling of non-stock lines be tried from
        ' the list.
        oTransaction.TransactionLines.Add(New Item With {.ItemObject = New NonStockItem})

        Dim Plugin As New ucItemInfo
        ' Both handlers must be attached before Enabled or ShowUserControl is read below, because
        ' the tests show that reading Enabled throws when SettingsAction has no handler.
        AddHandler Plugin.SettingsAction, AddressOf SettingsAction
        AddHandler Plugin.PropertyGridSettings, AddressOf PropertyGridSettings
        Plugin.oTransaction = oTransaction

        Dim frmTransaction As New myBaseForm With {.Name = "frmTransaction", .Text = String.Format("{0}: {1} {2}", oApp.AppName, Ledger, SubLedger), .Width = 600, .Height = 400}
        Dim btnSettings As New Button With {.Dock = DockStyle.Top, .AutoSize = True, .Image = Plugin.Logo, .Text = Plugin.Name, .TextImageRelation = TextImageRelation.ImageBeforeText}
        Call New ToolTip().SetToolTip(btnSettings, Plugin.ToolTipText)
        ' EditSettings raises PropertyGridSettings, which is answered by the dialog in
        ' PropertyGridSettings below.
        AddHandler btnSettings.Click, Sub() Plugin.EditSettings()

        ' Binding the list to the BindingList shows each line as it is added. The Format handler
        ' supplies each row's text instead of the type name.
        Dim lbLines As New ListBox With {.Dock = DockStyle.Fill, .FormattingEnabled = True, .DataSource = oTransaction.TransactionLines}
        frmTransaction.Controls.Add(lbLines)
        ' The handler uses late binding, which needs Option Strict Off. A Stock line reads, for
        ' example, "Stock item BOLT10", and any other line reads "Non-stock line".
        AddHandler lbLines.Format, Sub(sender, e) e.Value = If(TypeOf e.ListItem.ItemObject Is Stock, "Stock item " & e.ListItem.ItemObject.StkCode, "Non-stock line")
        ' Both checks go through SettingsAction to the stored settings. When either check is
        ' False, the panel is never added and list selections are never passed to the plug-in.
        If Plugin.Enabled AndAlso Plugin.ShowUserControl(Ledger, SubLedger) Then
            Dim pnlPlugins As New Panel With {.Dock = DockStyle.Right, .Width = 340}
            Plugin.Dock = DockStyle.Top
            pnlPlugins.Controls.Add(Plugin)
            frmTransaction.Controls.Add(pnlPlugins)
            ' Each change of selection hands the chosen line to the plug-in. SelectedItem is an
            ' Object and is passed through by late binding.
            AddHandler lbLines.SelectedIndexChanged, Sub() Plugin.UpdateItem(lbLines.SelectedItem, EventArgs.Empty)
        End If
        ' This control is added last, so WinForms docks it first. It then spans the whole width
        ' above the panel and the list, and the Fill list, added first, takes what is left.
        frmTransaction.Controls.Add(btnSettings)
        Application.Run(frmTransaction)
    End Sub

    ''' <summary>
    ''' Each setting is kept in its own file beside the program, for example "General.settings.xml".
    ''' Getting a setting that was never put returns an empty string, and DeserializeFromXML turns
    ''' that into the default settings.
    ''' </summary>
    Private Sub SettingsAction(sender As J2BasePI.iJ2BasePI, e As J2BasePI.PluginSettingsEventArgs)
        Dim SettingsFile = Path.Combine(AppFolder, e.SettingName & ".settings.xml")
        If e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.PutSetting Then
            File.WriteAllText(SettingsFile, e.SettingValue)
        Else
            e.SettingValue = If(File.Exists(SettingsFile), File.ReadAllText(SettingsFile), "")
        End If
    End Sub

    ''' <summary>
    ''' The grid edits the settings object passed as sender in place. Cancel is cleared only when OK
    ''' is chosen, and the tests show that the plug-in writes the settings back only if Cancel is
    ''' False afterwards.
    ''' </summary>
    Private Sub PropertyGridSettings(sender As Object, e As CancelEventArgs)
        Using dlgSettings As New Form With {.Text = "Settings", .Width = 420, .Height = 480}
            Dim btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            dlgSettings.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = sender})
            dlgSettings.Controls.Add(btnOK)
            dlgSettings.AcceptButton = btnOK
            If dlgSettings.ShowDialog() = DialogResult.OK Then e.Cancel = False
        End Using
    End Sub
End Module
