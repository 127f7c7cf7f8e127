Imports System.Windows.Controls
Imports ___zalroto

Namespace lineage2_sl
Partial Public NotInheritable Class MainPage
    Inherits UserControl

    ''' <summary>
    ''' OnProgressTimerStopped disposes the keep-alive timer and clears the field. After this call,
    ''' ScheduleProgressUpdate does nothing until another timer is assigned.
    ''' </summary>
    Private Sub OnRefreshRequested(ByVal b As Object)
        OnProgressTimerStopped()
    End Sub

    ''' <summary>
    ''' The keep-alive timer fires once straight away (due time 0, period Infinite, so it does not
    ''' repeat). If OnRefreshRequested has already cleared the timer, this call has no effect.
    ''' </summary>
    Private Sub OnResetRequested(ByVal b As Object)
        ScheduleProgressUpdate()
    End Sub

    ''' <summary>
    ''' The argument must be a ProtocolSession.ListingEntry, or CType throws. Nothing passes the
    ''' cast and then fails on the objectID read in OnObjectIdReceived.
    ''' </summary>
    Private Sub HandleObjectEvent(ByVal b As Object)
        OnObjectIdReceived(CType(b, ProtocolSession.ListingEntry))
    End Sub

    Private Sub OnObjectIdReceived(ByVal b As ProtocolSession.ListingEntry)
        ' CUInt throws before Controller is reached when objectID does not fit in 0 to 4294967295.
        Controller.ItemAction(CUInt(b.objectID))
    End Sub

    ''' <summary>
    ''' Holds an item's fields as plain text, so the count and price are neither parsed nor checked
    ''' here.
    ''' </summary>
    Public NotInheritable Class ItemRecord
        Private _itemName As String
        Private _itemCount As String
        Private _itemPrice As String
        Private _itemDetail As String

        Sub New(ByVal n As String, ByVal c As String, ByVal p As String, ByVal o As String)
            _itemName = n
            _itemCount = c
            _itemPrice = p
            _itemDetail = o
        End Sub
        Public Property name() As String
            Get
                Return _itemName
            End Get
            Set(ByVal value As String)
                _itemName = value
            End Set
        End Property
        Public Property count() As String
            Get
                Return _itemCount
            End Get
            Set(ByVal value As String)
                _itemCount = value
            End Set
        End Property
        Public Property price() As String
            Get
                Return _itemPrice
            End Get
            Set(ByVal value As String)
                _itemPrice = value
            End Set
        End Property
    End Class
    Public Delegate Sub NameCallback(ByVal name As String)
    Public Delegate Sub IdStringCallback(ByVal type As UInteger, ByVal name As String)
    Public NotInheritable Class ResourceHolder
    End Class
End Class

End Namespace
