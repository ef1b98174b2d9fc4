' Shows, for the current transaction line, how much of a stock item is held at each location, as a
' plugin control inside a transaction form. The host assigns oTransaction, asks ShowUserControl
' whether the control belongs on this ledger and sub-ledger, and then calls UpdateItem whenever
' the selected item changes. UpdateItem hands stock items to RefreshQty, which starts a background
' thread running RefreshQty2; that thread builds the location query and marshals back to the UI
' thread to fill the owner-drawn list box. Settings are loaded lazily through the SettingsAction
' event and then cached, so the host must handle that event before any setting is read. The
' show/hide state of the header line is kept per form in a registry value keyed by the plugin's
' UID.
Option Explicit On

Imports J2
Imports J2.J2_Lib
Imports J2.J2Errors
Imports J2.J2Logs
Imports J2.J2EventArg
Imports J2.J2Dialogue.modDialogues
Imports J2.J2_Lib.Filter_Helper

Imports IBS_DAL

Imports J2.StringExtensions

Imports IBS = IBSPI

Public Class ucItemInfo
    Implements J2BasePI.iJ2BasePI,
                 IBS.ITransactionExtraItemDetails,
                 IBS.IIBSPI,
                 J2BasePI.iUserControl
    Implements J2BasePI.iJ2BaseSettingsPI

#Region "Items Linq Data Source"
    ''' <summary>
    ''' Holds the transaction's lines and is replaced each time oTransaction is assigned.
    ''' </summary>
    Private WithEvents _ItemsBindingList As J2.mySortableBindingList(Of Item) = Nothing

    Private WithEvents _oTransaction As Transaction2 = Nothing
    Public Property oTransaction As Transaction2 Implements IBS.ITransactionExtraItemDetails.oTransaction
        Set(value As Transaction2)
            _oTransaction = value
            ' The value must not be Nothing, because its TransactionLines are read straight away.
            _ItemsBindingList = _oTransaction.TransactionLines
        End Set
        Get
            Return _oTransaction
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Loads settings first, which throws if the host cannot supply them, then maps the ledger and
    ''' sub-ledger pair to one of six flags. For example, PurchaseLedger with DeliverySubLedger and
    ''' ShowInPurchaseDeliveryTransactions set to True leaves noShow False, so the result is True.
    ''' Every other pair hides the control.
    ''' </summary>
    Public Function ShowUserControl(Ledger As enumLedger, SubLedger As enumSubLedger) As Boolean Implements IBS.ITransactionExtraItemDetails.ShowUserControl
        ' Starts hidden, so only the six matched cases can turn the control on.
        Dim noShow As Boolean = True
        '
        GetSettings()
        '
        Select Case Ledger
            Case enumLedger.SalesLedger
                Select Case SubLedger
                    Case enumSubLedger.InvoiceSubLedger
                        noShow = Not (_Settings.ShowInSalesTransactions)
                    Case enumSubLedger.DeliverySubLedger
                        noShow = Not (_Settings.ShowInSalesDeliveryTransactions)
                    Case enumSubLedger.OrderSubLedger
                        noShow = Not (_Settings.ShowInSalesOrderTransactions)
                    Case Else
                        noShow = True
                End Select
            Case enumLedger.PurchaseLedger
                Select Case SubLedger
                    Case enumSubLedger.InvoiceSubLedger
                        noShow = Not (_Settings.ShowInPurchaseTransactions)
                    Case enumSubLedger.DeliverySubLedger
                        noShow = Not (_Settings.ShowInPurchaseDeliveryTransactions)
                    Case enumSubLedger.OrderSubLedger
                        noShow = Not (_Settings.ShowInPurchaseOrderTransactions)
                    Case Else
                        noShow = True
                End Select
            Case Else
                noShow = True
        End Select
        '
        Return Not noShow
    End Function

#Region "Item Details"
    Private WithEvents _oItem As Item = Nothing
    Private _LastItemHash As String = ""
    ''' <summary>
    ''' Skips work when the item's hash string equals the last one seen. Two calls with the same
    ''' unchanged item run only one query. A Nothing item hashes to "", so repeated Nothing calls
    ''' are skipped, as is a first Nothing call. The hash is stored before the refresh runs, so if
    ''' the refresh fails the same item is not retried until a different item arrives.
    ''' </summary>
    Public Sub UpdateItem(ByVal oItem As Item, e As EventArgs) Implements IBS.ITransactionExtraItemDetails.UpdateItem
        '
        'If no item, just blank out and return
        '
        Dim ItemHash As String = If(oItem Is Nothing, "", oItem.GetHashString)
        If ItemHash = _LastItemHash Then Exit Sub
        _LastItemHash = ItemHash
        '
        Try
            ' Passes the underlying item object, or Nothing, so RefreshQty can decide between
            ' querying and clearing.
            RefreshQty(If(oItem Is Nothing, Nothing, oItem.ItemObject))
        Catch exApp As myAppException
            ErrorMsg(exApp.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Concat("Application {0} captured an exception while", Environment.NewLine, "Updating the Item in the Plugin,").FormatWith(oApp.AppName))
            '
            If DebugMode() OrElse oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                '
                If DebugMode() Then Stop
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Only Stock items are queried. Any other object, or Nothing, clears the list at once.
    ''' Clearing also drops _RefreshThread, so a worker that is still running finds it is no longer
    ''' current and discards its results. The data connection is fetched here on the caller's thread
    ''' and handed to the worker along with the stock code.
    ''' </summary>
    Private Sub RefreshQty(oItem As IBS_DAL.IItem)
        Try
            If IsNothing(oItem) = False AndAlso TypeOf oItem Is Stock Then
                Dim oData = ApplicationLibrary.fGetDataConnection(False)
                Dim oStock = CType(oItem, Stock)
                Dim args = New Object() {oData, oStock.StkCode}
                Dim t As System.Threading.Thread
                ' Each item change starts its own thread, and only the latest one may fill the list.
                ' Background threads do not keep the process alive when the application closes.
                t = New System.Threading.Thread(AddressOf RefreshQty2)
                t.IsBackground = True
                ' Recorded before Start so the worker, when it compares itself with
                ' _RefreshThread, is already seen as the current thread.
                _RefreshThread = t
                t.Start(args)
            Else
                _RefreshThread = Nothing
                lbLocQtys.Items.Clear()
            End If
        Catch ex As Exception
            ' A control that is already disposed ends quietly with no log entry or message.
            If IsDisposed Then Exit Sub
            LogError(ex)
            If DebugMode() OrElse oApp.UserInfo.IsDealer Then
                ErrorMsg(String.Format("Application {0} captured an exception while" & vbCrLf & "Refreshing the Location Quantities! Please refresh the data!", oApp.AppName))
                ErrorMsg(ex.Message)
                If DebugMode() Then Stop
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The thread started for the latest item. Set and read on the UI thread only.
    ''' </summary>
    Private _RefreshThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' Params must be laid out as RefreshQty builds them: index 0 is the data context and index 1
    ''' is the stock code.
    ''' </summary>
    Private Sub RefreshQty2(Params() As Object)
        Try
            Dim oData As IBSDataContext = Params(0)
            Dim StkCode As String = Params(1)
            '
            Dim LocCodeList = (From x As StringValue In Me.Settings.LocationCodeList Select x.Value.ToUpperInvariant).ToArray
            ' The query is deferred, so nothing runs here. It joins quantities to locations to get
            ' each description and sorts by location code. A stock code with no quantity rows
            ' gives an empty list.
            Dim qryLQ = From LQ In oData.LocationQuantities
                                Join Loc In oData.Locations On LQ.LQLocCode Equals Loc.LocCode
                                Where LQ.LQStkCode.Equals(StkCode)
                                Select LQ.LQLocCode, Loc.LocDesc, LQ.LQQty
                                Order By LQLocCode
            '
            If (LocCodeList.Any) Then
                ' Narrows the query to the configured codes. With the codes MAIN and SHOP, only
                ' those two rows remain.
                qryLQ = From f In qryLQ
                             Where LocCodeList.Contains(f.LQLocCode)
            End If
            ' Invoke marshals to the UI thread. ToArray sits inside the delegate, so the query is
            ' executed on the UI thread and the list is cleared and refilled in one step, unless a
            ' later item change has started another thread or emptied the list since.
            Dim oThread = System.Threading.Thread.CurrentThread
            lbLocQtys.Invoke(Sub()
                                 If oThread IsNot _RefreshThread Then Exit Sub
                                 lbLocQtys.Items.Clear()
                                 lbLocQtys.Items.AddRange(qryLQ.ToArray)
                             End Sub)
        Catch exThreadAborted As ThreadAborted
            'Do Nothing
        Catch exThreadAbort As Threading.ThreadAbortException
            ' A thread abort ends the worker without any message.
            Exit Sub
        Catch exObjectDisposed As ObjectDisposedException
            'Ignore
        Catch exArg As ArgumentException
            'End of GUI
        Catch exApp As myAppException
            ' Application exceptions show their own message, without logging.
            ErrorMsg(exApp.Message)
        Catch ex As Exception
            If IsDisposed Then Exit Sub
            ' Unexpected errors are logged and shown to every user. Only dealers, or a debug run,
            ' see the exception's own message.
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while" & vbCrLf & "Refreshing the Location Quantities! Please refresh the data!", oApp.AppName))
            If DebugMode() OrElse oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Stop
            End If
        End Try
    End Sub
#End Region

#Region "Settings"
    ''' <summary>
    ''' Once loaded, the cache is never cleared in this class. EditSettings writes the host's copy
    ''' without touching it, so an instance that has already loaded its settings keeps the old
    ''' values.
    ''' </summary>
    Friend _Settings As clsPluginSettings = Nothing
    Private ReadOnly Property Settings As clsPluginSettings
        Get
            If _Settings Is Nothing Then
                GetSettings()
            End If
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Asks the host, through SettingsAction, for the setting named "General". The host fills
    ''' SettingValue with XML, which is deserialized into the cache. The method throws when no value
    ''' comes back, and RaiseSettingAction throws when no handler is attached.
    ''' </summary>
    Private Sub GetSettings()
        If _Settings Is Nothing Then
            '
            Dim oSetting As New J2BasePI.PluginSettingsEventArgs
            oSetting.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetSetting
            oSetting.Plugin = Me
            oSetting.SettingName = "General"
            RaiseSettingAction(oSetting)
            '
            If oSetting.SettingValue Is Nothing Then
                Throw New Exception("Could not get Settigns for this Plugin!")
            Else
                _Settings = clsPluginSettings.DeserializeFromXML(oSetting.SettingValue)
            End If
        End If
    End Sub

#Region "iJ2PluginPI"

#Region "Events"

    'The compiler takes care of the raise
    Public Event PropertyGridSettings(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Implements J2BasePI.iJ2BaseSettingsPI.PropertyGridSettings
    'The compiler takes care of the raise
    Public Event SettingsAction(ByVal sender As J2BasePI.iJ2BasePI, ByVal e As J2BasePI.PluginSettingsEventArgs) Implements J2BasePI.iJ2BaseSettingsPI.SettingsAction

#End Region

#Region "Properties"

    Public Property enuSettingsType As J2BasePI.App_Library.enumPluginSettingsType = Nothing Implements J2BasePI.iJ2BaseSettingsPI.enuSettingsType
    Public Property GetSuffixName As String = "" Implements J2BasePI.iJ2BaseSettingsPI.GetSuffixName

#End Region

#Region "Methods"

    ''' <summary>
    ''' Handlers fill e in place. The check reads the event's hidden delegate field, so raising the
    ''' event with no subscriber fails loudly instead of silently returning an empty setting.
    ''' </summary>
    Friend Sub RaiseSettingAction(ByRef e As J2BasePI.PluginSettingsEventArgs)
        If Me.SettingsActionEvent IsNot Nothing Then
            RaiseEvent SettingsAction(Me, e)
        Else
            Throw New Exception("Event 'SettingsAction' is not handled!")
        End If
    End Sub

    ''' <summary>
    ''' Reads a fresh copy of the settings and offers it to a property-grid handler with Cancel
    ''' preset to True. Only a handler that sets Cancel to False causes the edited object to be
    ''' serialized and sent back as PutSetting, reusing the same args object. If the host returns no
    ''' value, nothing happens.
    ''' </summary>
    Public Sub EditSettings() Implements J2BasePI.iJ2BaseSettingsPI.EditSettings
        '
        Dim oSetting As New J2BasePI.PluginSettingsEventArgs
        Dim SettingObject As clsPluginSettings = Nothing
        '
        oSetting.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetSetting
        oSetting.Plugin = Me
        oSetting.SettingName = "General"
        RaiseSettingAction(oSetting)
        '
        If oSetting.SettingValue IsNot Nothing Then
            SettingObject = clsPluginSettings.DeserializeFromXML(oSetting.SettingValue)
            '
            Dim e1 As New System.ComponentModel.CancelEventArgs() With {.Cancel = True}
            RaiseEvent PropertyGridSettings(SettingObject, e1)
            If e1.Cancel = False Then
                oSetting.SettingValue = SettingObject.SerializeToXML
                oSetting.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.PutSetting
                RaiseSettingAction(oSetting)
            End If
        End If
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Name As String Implements J2BasePI.iJ2BasePI.Name
        Get
            Return "Transaction Item : Location Qtys"
        End Get
    End Property

    Private Sub PluginInitialized() Implements J2BasePI.iJ2BasePI.PluginInitialized
    End Sub

    ''' <summary>
    ''' Both SortOrder and Enabled load settings on first use, so reading either can throw if the
    ''' host supplies none.
    ''' </summary>
    Public ReadOnly PROPERTY SortOrder AS Byte Implements J2BasePI.iJ2BasePI.SortOrder
        GET
            GetSettings()
            return _Settings.SortOrder
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY Enabled AS Boolean Implements J2BasePI.iJ2BasePI.Enabled
        GET
            GetSettings
            Return _Settings.Enabled
        END GET
    END PROPERTY

    PUBLIC READONLY PROPERTY AboutAuthor AS String Implements J2BasePI.iJ2BasePI.AboutAuthor
        GET
            Return "Northwind Software Development Team"
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY AboutCopyright AS String Implements J2BasePI.iJ2BasePI.AboutCopyright
        GET
            Return "© Northwind Software"
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY AboutDescription AS String Implements J2BasePI.iJ2BasePI.AboutDescription
        GET
            Return "GUI for Transaction Item : Location Qtys"
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY AboutFullName AS String Implements J2BasePI.iJ2BasePI.AboutFullName
        GET
            RETURN "Transaction Item : Location Qtys"
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY AboutDate AS DateTime Implements J2BasePI.iJ2BasePI.AboutDate
        GET
            Return System.Reflection.Assembly.GetExecutingAssembly.LastWriteTime
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY AboutVersion AS Version Implements J2BasePI.iJ2BasePI.AboutVersion
        GET
            Return System.Reflection.Assembly.GetExecutingAssembly.AssemblyVersion
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY DLLFile AS String Implements J2BasePI.iJ2BasePI.DLLFile
        GET
            RETURN New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FullName
        END GET
    END PROPERTY

    Private _ContextMenuStrip As ContextMenuStrip = Nothing
    Public ReadOnly Property ContextMenuStrip As ContextMenuStrip Implements J2BasePI.iJ2BasePI.ContextMenuStrip
        Get
            Return _ContextMenuStrip
        End Get
    End Property
    PUBLIC READONLY PROPERTY ToolTipText AS String Implements J2BasePI.iJ2BasePI.ToolTipText
        GET
            Return AboutDescription
        END GET
    END PROPERTY

    PUBLIC READONLY PROPERTY UID as Guid Implements J2BasePI.iJ2BasePI.UID
        GET
            ' This fixed identity also keys the stored show/hide status through
            ' PluginRegKeyPrefix.
            RETURN System.Guid.Parse("72122462-183f-4532-a0ab-89f5f564a63f")
        END GET
    END PROPERTY
    PUBLIC READONLY PROPERTY Logo AS Image Implements J2BasePI.iJ2BasePI.Logo
        GET
            RETURN My.Resources.Trans_Item_Info_Extra_Info_Loc_Qtys
        END GET
    END PROPERTY

#End Region

#End Region
#End Region

    ''' <summary>
    ''' Combined with ": Initial Status" to name the form-level registry value that Load reads and
    ''' the StatusChanged handler writes.
    ''' </summary>
    Private ReadOnly Property PluginRegKeyPrefix As String
        Get
            Return String.Format("Plugin {0}", UID.ToString)
        End Get
    End Property

#Region "Control Methods"
#Region "UI Layout"

    ''' <summary>
    ''' Applies the new visibility, then saves the enum name so Load can restore it. Forms that are
    ''' not myBaseForm keep no saved state.
    ''' </summary>
    Private Sub UcShowHideLine1_StatusChanged(sender As Object, e As DataChangedEventArgs)
        ShowHide()
        Dim oForm = Me.FindForm
        If TypeOf (oForm) Is myBaseForm Then
            CType(oForm, myBaseForm).PutFormRegKeyValue(String.Format("{0}: Initial Status", PluginRegKeyPrefix), [Enum].GetName(GetType(ucShowHideLine.enumStatus), CType(e.NowData, ucShowHideLine.enumStatus)))
        End If
    End Sub

    Private Sub ShowHide()
        lbLocQtys.Visible = (UcShowHideLine1.Status = ucShowHideLine.enumStatus.Show)
    End Sub

    ''' <summary>
    ''' Sizes the list before anything is shown. A positive Height setting wins. Otherwise one
    ''' placeholder row is added per configured location so PreferredHeight can be measured; for
    ''' example, three codes give a list three rows tall. The placeholders are then cleared. With
    ''' neither setting, the designer height stays. The control then fixes its own height to fit.
    ''' </summary>
    Private Sub ucItemInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If oApp Is Nothing Then Exit Sub
        '
        Dim oForm = Me.FindForm
        If Settings.Height > 0 Then
            lbLocQtys.Height = Settings.Height
        ElseIf Settings.LocationCodeList.Count > 0 Then
            For ctr = 1 To Settings.LocationCodeList.Count
                lbLocQtys.Items.Add("A")
            Next
            lbLocQtys.Height = lbLocQtys.PreferredHeight
        End If
        Me.AutoSize = False
        Me.Height = Me.PreferredSize.Height
        lbLocQtys.Items.Clear()
        '
        UcShowHideLine1.HeaderText = AboutFullName
        If TypeOf (oForm) Is myBaseForm Then
            Dim Status As ucShowHideLine.enumStatus = ucShowHideLine.enumStatus.Show
            ' A missing or unreadable stored value leaves the header line's status as it already
            ' is.
            If [Enum].TryParse(CType(oForm, myBaseForm).GetFormRegKeyValue(String.Format("{0}: Initial Status", PluginRegKeyPrefix)), Status) Then
                UcShowHideLine1.Status = Status
            End If
        End If
        ' The handler is attached only after this, so restoring the status during Load does not
        ' write it straight back to the registry.
        ShowHide()
        '
        AddHandler UcShowHideLine1.StatusChanged, AddressOf UcShowHideLine1_StatusChanged
    End Sub

    ''' <summary>
    ''' Fetched once per control and cached for its lifetime. It supplies the rounding applied to
    ''' the quantity column.
    ''' </summary>
    Private ReadOnly Property QtyDA As DecimalAccuracy
        Get
            If _QtyDA Is Nothing Then
                Dim oData = ApplicationLibrary.fGetDataConnection(False)
                _QtyDA = oData.GetDecimalAccuracy("TG01")
            End If
            Return _QtyDA
        End Get
    End Property
    Private _QtyDA As DecimalAccuracy = Nothing

    ''' <summary>
    ''' The items are the anonymous rows from RefreshQty2, read through late binding as LQLocCode,
    ''' LocDesc and LQQty. Three fixed columns sit side by side: 50 px for the code, 200 px for the
    ''' description, and 70 px for the quantity, right-aligned. With bounds starting at x = 0, they
    ''' span 0–50, 50–250 and 250–320.
    ''' </summary>
    Private Sub lbLocQtys_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lbLocQtys.DrawItem
        If e.Index >= 0 Then
            e.Graphics.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
            e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            e.Graphics.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
            e.DrawBackground()
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then 'Selected
                Using myBrush As Drawing.Brush = New SolidBrush(Color.LightGray)
                    e.Graphics.FillRectangle(myBrush, e.Bounds)
                End Using
            End If
            '
            Dim LQ As Object = CType(sender, ListBox).Items(e.Index)
            Using myBrush As Drawing.Brush = New SolidBrush(Color.Black)
                Dim rct1 As New Rectangle(e.Bounds.Location, New Size(50, e.Bounds.Height))
                e.Graphics.DrawString(LQ.LQLocCode, _ListBoxFont, myBrush, rct1)
                '
                rct1 = New Rectangle(New Point(rct1.Right, rct1.Top), New Size(200, e.Bounds.Height))
                e.Graphics.DrawString(LQ.LocDesc, _ListBoxFont, myBrush, rct1)
                '
                rct1 = New Rectangle(New Point(rct1.Right, rct1.Top), New Size(70, e.Bounds.Height))
                Dim sf As New StringFormat() With {.Alignment = StringAlignment.Far}
                e.Graphics.DrawString(QtyDA.NumRound(LQ.LQQty, DecimalAccuracy.enumDAType.QtyDA), _ListBoxFont, myBrush, rct1, sf)
            End Using
        End If
        ' Runs even when Index is -1, so an empty list still shows focus.
        e.DrawFocusRectangle()
    End Sub
    ''' <summary>
    ''' Scales the control's font size by 8/8.25. The default 8.25 pt gives 8 pt, and 9.75 pt gives
    ''' about 9.45 pt.
    ''' </summary>
    Private _ListBoxFont As New Drawing.Font("Microsoft Sans Serif", (CSng(Me.Font.Size / 8.25 * 8.0)), Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point) 'Present Font resized
#End Region
#End Region
End Class
