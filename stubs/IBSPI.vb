' Stand-in for the host program's plug-in interfaces IBSPI, which are not to be had:
' the members that the plug-in implements, no more.
Imports IBS_DAL

Namespace IBSPI
    Public Interface IIBSPI
    End Interface

    Public Interface ITransactionExtraItemDetails
        Property oTransaction As Transaction2
        Function ShowUserControl(Ledger As enumLedger, SubLedger As enumSubLedger) As Boolean
        Sub UpdateItem(oItem As Item, e As EventArgs)
    End Interface
End Namespace
