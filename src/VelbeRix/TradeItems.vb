' Holds the fields of one trade line as strings, each exposed through a get/set property that has
' no validation or calculation.
Namespace VelbeRix
Public Class TradeItems


    Private _Position As String
    ''' <summary>
    ''' The property has no As clause, so it is typed Object and its setter accepts any value.
    ''' Storing that value in the String field converts it, so setting 3 returns "3".
    ''' </summary>
    Public Property Position
        Get
            Return _Position
        End Get
        Set(value)
            _Position = value
        End Set
    End Property

    Private _Quantity As String
    Public Property Quantity
        Get
            Return _Quantity
        End Get
        Set(value)
            _Quantity = value
        End Set
    End Property

    Private _name As String
    Public Property Name
        Get
            Return _name
        End Get
        Set(value)
            _name = value
        End Set
    End Property

    Private _description As String
    Public Property Description
        Get
            Return _description
        End Get
        Set(value)
            _description = value
        End Set
    End Property

    Private _netPrice As String
    ''' <summary>
    ''' Price reads and writes _netPrice, so it holds whatever net figure the caller assigns.
    ''' </summary>
    Public Property Price
        Get
            Return _netPrice
        End Get
        Set(value)
            _netPrice = value
        End Set
    End Property

    Private _currency As String
    Public Property Currency
        Get
            Return _currency
        End Get
        Set(value)
            _currency = value
        End Set
    End Property
    Private _UnitCode As String


    Private _Total As String
    ''' <summary>
    ''' Total is stored as assigned and is not calculated from Quantity or Price.
    ''' </summary>
    Public Property Total()
        Get
            Return _Total
        End Get
        Set(value)
            _Total = value
        End Set
    End Property

End Class
End Namespace
