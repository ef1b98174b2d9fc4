Imports System.Xml.Serialization
Imports J2.J2_Lib.Filter_Helper

''' <summary>
''' The plug-in's settings, stored by the host as XML under "General" and edited in a PropertyGrid.
''' </summary>
Public Class clsPluginSettings
    Public Property ShowInSalesTransactions As Boolean = True
    Public Property ShowInSalesDeliveryTransactions As Boolean = True
    Public Property ShowInSalesOrderTransactions As Boolean = True
    Public Property ShowInPurchaseTransactions As Boolean = True
    Public Property ShowInPurchaseDeliveryTransactions As Boolean = True
    Public Property ShowInPurchaseOrderTransactions As Boolean = True
    Public Property Enabled As Boolean = True
    Public Property SortOrder As Byte
    ''' <summary>The list's height in pixels; 0 sizes it to the location codes.</summary>
    Public Property Height As Integer
    ''' <summary>The locations to list; none lists them all.</summary>
    Public Property LocationCodeList As New List(Of StringValue)

    Private Shared ReadOnly oSerializer As New XmlSerializer(GetType(clsPluginSettings))

    Public Function SerializeToXML() As String
        Using oWriter As New IO.StringWriter
            oSerializer.Serialize(oWriter, Me)
            Return oWriter.ToString
        End Using
    End Function

    ''' <summary>Empty text, when the host has nothing stored yet, gives the default settings.</summary>
    Public Shared Function DeserializeFromXML(XML As String) As clsPluginSettings
        If String.IsNullOrEmpty(XML) Then Return New clsPluginSettings
        Using oReader As New IO.StringReader(XML)
            Return CType(oSerializer.Deserialize(oReader), clsPluginSettings)
        End Using
    End Function
End Class
