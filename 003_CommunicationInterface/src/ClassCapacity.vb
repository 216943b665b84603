''' <summary>
''' One weighing platform of a scale: whether it is in use, its name, its capacity with its unit,
''' its division with its unit, and the decimals shown.
''' </summary>
Public Class ClassCapacity

#Region " Enums "
    ''' <summary>
    ''' Unit of measure of a capacity or a division.
    ''' </summary>
    Public Enum eUnitaDiMisura
        ''' <summary>
        ''' Units are stored by member name in the configuration file and parsed back by name, so
        ''' renaming a member stops files that hold the old name from loading.
        ''' </summary>
        Kg
        g
    End Enum
#End Region

#Region " Variables "
    ''' <summary>
    ''' The only constructor assigns every field, so these initial values never survive
    ''' construction.
    ''' </summary>
    Private _Enabled As Boolean = False
    Private _Name As String = String.Empty
    ''' <summary>
    ''' Capacity and Division are held each in its own unit and nothing here converts between Kg and
    ''' g. A 30 Kg capacity with a 5 g division keeps 30 and 5 as they are.
    ''' </summary>
    Private _Capacity As Decimal = 0
    Private _CapacityUnit As eUnitaDiMisura = eUnitaDiMisura.Kg
    Private _Division As Decimal = 0
    Private _DivisionUnit As eUnitaDiMisura = eUnitaDiMisura.g
    ''' <summary>
    ''' Decimals counts digits but is a Decimal. The configuration reader fills it through
    ''' Decimal.Parse in the invariant culture, as it does the two amounts.
    ''' </summary>
    Private _Decimals As Decimal = 0
#End Region

#Region " Properties "
    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Capacity As Decimal
        Get
            Return _Capacity
        End Get
        Set(ByVal value As Decimal)
            _Capacity = value
        End Set
    End Property

    Public Property CapacityUnit As eUnitaDiMisura
        Get
            Return _CapacityUnit
        End Get
        Set(ByVal value As eUnitaDiMisura)
            _CapacityUnit = value
        End Set
    End Property

    Public Property Division As Decimal
        Get
            Return _Division
        End Get
        Set(ByVal value As Decimal)
            _Division = value
        End Set
    End Property

    Public Property DivisionUnit As eUnitaDiMisura
        Get
            Return _DivisionUnit
        End Get
        Set(ByVal value As eUnitaDiMisura)
            _DivisionUnit = value
        End Set
    End Property

    Public Property Decimals As Decimal
        Get
            Return _Decimals
        End Get
        Set(ByVal value As Decimal)
            _Decimals = value
        End Set
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' No value is checked, so a zero, negative or fractional capacity, division or decimals is
    ''' kept as given. The configuration reader builds each platform through this constructor from
    ''' the attributes of one Capacity element.
    ''' </summary>
    Public Sub New(ByVal Enabled As Boolean, ByVal Name As String, ByVal Capacity As Decimal, ByVal CapacityUnit As eUnitaDiMisura, ByVal Division As Decimal, ByVal DivisionUnit As eUnitaDiMisura, ByVal Decimals As Decimal)
        _Enabled = Enabled
        _Name = Name
        _Capacity = Capacity
        _CapacityUnit = CapacityUnit
        _Division = Division
        _DivisionUnit = DivisionUnit
        _Decimals = Decimals
    End Sub
#End Region

End Class
