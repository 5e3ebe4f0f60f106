Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Namespace ClsWebInventory

    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class IPConnection_Data
        Public IPConnection As String
        Public DatabaseName As String
    End Class

    Public Class Shops

        ''' <summary>The shops that are inventories, into shopList; False with the reason in result when they can't be read.</summary>
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal shopList As List(Of Shop_Data), ByRef result As String) As Boolean
            ' Rows come back ordered by ShopID, and Fill appends them to shopList, so items
            ' already in the list stay ahead of the new ones.
            Return objDB.Fill("SELECT ShopID, ShopName FROM shop_data WHERE IsInventory = 1 ORDER BY ShopID", objCnn, shopList, Function(row) New Shop_Data With {.ShopID = row("ShopID"), .ShopName = row("ShopName")}, result)
        End Function

        ''' <summary>The servers and databases through which a shop is reached.</summary>
        Public Shared Function GetIPConnection(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByRef result As String) As List(Of IPConnection_Data)
            Dim connections As New List(Of IPConnection_Data)
            ' The Boolean from Fill is not kept, so a failed read and a shop with no rows both
            ' give an empty list; only result, which Fill sets just on failure, tells them apart.
            objDB.Fill("SELECT IPConnection, DatabaseName FROM shop_ipconnection WHERE ShopID = @p0", objCnn, connections, Function(row) New IPConnection_Data With {.IPConnection = row("IPConnection"), .DatabaseName = row("DatabaseName")}, result, shopID)
            Return connections
        End Function

        ''' <summary>
        ''' True only when a single echo comes back with Success; any other status, or an exception
        ''' such as a host name that can't be resolved, gives False.
        ''' </summary>
        Public Shared Function PingHost(ByVal host As String) As Boolean
            Try
                Return New Net.NetworkInformation.Ping().Send(host).Status = Net.NetworkInformation.IPStatus.Success
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    Public Class Documents

        ''' <summary>1 when documents of this type are sent online to HQ, else 0.</summary>
        Public Shared Function CheckRequestOnlineMode(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal documentTypeID As Integer) As Integer
            Dim table As DataTable = objDB.List("SELECT RequestOnlineMode FROM documenttype WHERE DocumentTypeID = @p0", objCnn, documentTypeID)
            ' A document type with no row gives 0, the same answer as a type that is not sent
            ' online.
            If table.Rows.Count = 0 Then Return 0
            Return table.Rows(0)("RequestOnlineMode")
        End Function

    End Class

End Namespace
