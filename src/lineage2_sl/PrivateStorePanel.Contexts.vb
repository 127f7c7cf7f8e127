Namespace lineage2_sl
Partial Public NotInheritable Class PrivateStorePanel
    Partial Friend NotInheritable Class BuyContext
        ''' <summary>
        ''' The shop item's Key is turned into a string with ToString before it is compared with
        ''' Item.objectID. Every Matches method in these three contexts applies this same test
        ''' against its own Item.
        ''' </summary>
        Public Function MatchesCartItem(shopItem As ProtocolSession.ShopItem) As Boolean
            Return shopItem.Key.ToString() = Item.objectID
        End Function

        Public Function MatchesNewItem(shopItem As ProtocolSession.ShopItem) As Boolean
            Return shopItem.Key.ToString() = Item.objectID
        End Function
    End Class

    Partial Friend NotInheritable Class SellContext
        Public Function MatchesSelected(shopItem As ProtocolSession.ShopItem) As Boolean
            Return shopItem.Key.ToString() = Item.objectID
        End Function
    End Class

    Partial Friend NotInheritable Class AddContext
        ''' <summary>
        ''' Same key test as BuyContext; which list of shop items it is run over is decided by the
        ''' caller.
        ''' </summary>
        Public Function MatchesWarehouseItem(shopItem As ProtocolSession.ShopItem) As Boolean
            Return shopItem.Key.ToString() = Item.objectID
        End Function

        Public Function MatchesInventoryItem(shopItem As ProtocolSession.ShopItem) As Boolean
            Return shopItem.Key.ToString() = Item.objectID
        End Function
    End Class
End Class

End Namespace
