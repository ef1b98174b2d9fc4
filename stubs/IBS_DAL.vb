' Stand-in for the host program's data layer IBS_DAL, which is not to be had. Its data come
' from a plain XML file that the host names in ApplicationLibrary.DataFile, for example:
'   <Data>
'     <DecimalAccuracy DACode="TG01" DAQtyDecimals="2" />
'     <Location LocCode="MAIN" LocDesc="Main warehouse" />
'     <LocationQuantity LQStkCode="BOLT10" LQLocCode="MAIN" LQQty="12.5" />
'   </Data>
Namespace IBS_DAL
    Public Enum enumLedger
        SalesLedger
        PurchaseLedger
    End Enum

    Public Enum enumSubLedger
        InvoiceSubLedger
        DeliverySubLedger
        OrderSubLedger
    End Enum

    Public Interface IItem
    End Interface

    Public Class Stock
        Implements IItem
        Public Property StkCode As String
    End Class

    ''' <summary>A line with no stock behind it, such as a service or a text line.</summary>
    Public Class NonStockItem
        Implements IItem
    End Class

    ''' <summary>A transaction line.</summary>
    Public Class Item
        Public Property ItemObject As IItem

        Public Function GetHashString() As String
            Dim oStock = TryCast(ItemObject, Stock)
            Return If(oStock Is Nothing, "Line:" & Runtime.CompilerServices.RuntimeHelpers.GetHashCode(ItemObject), "Stock:" & oStock.StkCode)
        End Function
    End Class

    Public Class Transaction2
        Public Property TransactionLines As New J2.mySortableBindingList(Of Item)
    End Class

    Public Class Location
        Public Property LocCode As String
        Public Property LocDesc As String
    End Class

    Public Class LocationQuantity
        Public Property LQStkCode As String
        Public Property LQLocCode As String
        Public Property LQQty As Decimal
    End Class

    Public Class DecimalAccuracy
        Public Enum enumDAType
            QtyDA
        End Enum
        Public Property DACode As String
        Public Property DAQtyDecimals As Integer

        Public Function NumRound(Value As Decimal, DAType As enumDAType) As Decimal
            Return Math.Round(Value, DAQtyDecimals, MidpointRounding.AwayFromZero)
        End Function
    End Class

    Public Class IBSDataContext
        Public ReadOnly Property Locations As IQueryable(Of Location)
        Public ReadOnly Property LocationQuantities As IQueryable(Of LocationQuantity)
        Private ReadOnly DecimalAccuracies As List(Of DecimalAccuracy)

        Public Sub New(DataFile As String)
            Dim oData = XDocument.Load(DataFile).Root
            Locations = (From x In oData.<Location> Select New Location With {.LocCode = x.@LocCode, .LocDesc = x.@LocDesc}).ToList.AsQueryable
            LocationQuantities = (From x In oData.<LocationQuantity>
                                  Select New LocationQuantity With {.LQStkCode = x.@LQStkCode, .LQLocCode = x.@LQLocCode,
                                                                    .LQQty = Decimal.Parse(x.@LQQty, Globalization.CultureInfo.InvariantCulture)}).ToList.AsQueryable
            DecimalAccuracies = (From x In oData.<DecimalAccuracy> Select New DecimalAccuracy With {.DACode = x.@DACode, .DAQtyDecimals = CInt(x.@DAQtyDecimals)}).ToList
        End Sub

        Public Function GetDecimalAccuracy(DACode As String) As DecimalAccuracy
            Return DecimalAccuracies.FirstOrDefault(Function(x) x.DACode = DACode)
        End Function
    End Class

    Public Class ApplicationLibrary
        ''' <summary>The data file, named by the host program.</summary>
        Public Shared Property DataFile As String

        ''' <summary>Opens the data; this read-only stand-in keeps no changes, so ObjectTracking is not used.</summary>
        Public Shared Function fGetDataConnection(ObjectTracking As Boolean) As IBSDataContext
            Return New IBSDataContext(DataFile)
        End Function
    End Class
End Namespace
