''' <summary>
''' Holds rows of text values for stock positions, watchlist entries, symbol lookups and news items,
''' one class per kind of row. Each class copies its constructor arguments, in order, into private
''' String fields and exposes each field through a read/write property whose name can differ from
''' the field's own name. Nothing is parsed, checked or computed here: prices, dates, counts and
''' percentages arrive already formatted as strings, and setters accept any value, Nothing included.
''' The one conversion is in NewsItem, which turns its Date argument into text when it is
''' constructed.
''' </summary>
Public Class SoldPosition
    ''' <summary>
    ''' All eleven fields are String and are assigned only by the constructor or the setters below.
    ''' No field is derived from another, so Profit_Loss and Percentage_Change stay whatever text
    ''' the caller supplied.
    ''' </summary>
    Private _symbol, _name, _purchasedate, _purchaseprice, _purchasequantity, _selldate, _sellprice, _stocks, _days, _change, _profit As String
    ''' <summary>
    ''' Arguments are positional: s1 to s11 land in the fields in declaration order, so s8 is the
    ''' value read back through Shares_Sold and s9 the one read through No_of_Days. Because every
    ''' parameter is a String, swapping two arguments still compiles and simply stores the values in
    ''' the wrong slots.
    ''' </summary>
    Public Sub New(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String, ByVal s4 As String, ByVal s5 As String, ByVal s6 As String, ByVal s7 As String, ByVal s8 As String, ByVal s9 As String, ByVal s10 As String, ByVal s11 As String)
        _symbol = s1
        _name = s2
        _purchasedate = s3
        _purchaseprice = s4
        _purchasequantity = s5
        _selldate = s6
        _sellprice = s7
        _stocks = s8
        _days = s9
        _change = s10
        ' Once the constructor finishes, every field has been assigned, but an argument passed as
        ' Nothing stays Nothing until a setter replaces it.
        _profit = s11
    End Sub
    ''' <summary>
    ''' Every property in the file follows this pattern: Get returns the field and Set overwrites
    ''' it, with no check, conversion or notification.
    ''' </summary>
    Public Property Symbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal value As String)
            _symbol = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Purchase_Date() As String
        Get
            Return _purchasedate
        End Get
        Set(ByVal value As String)
            _purchasedate = value
        End Set
    End Property
    Public Property Purchase_Price() As String
        Get
            Return _purchaseprice
        End Get
        Set(ByVal value As String)
            _purchaseprice = value
        End Set
    End Property
    Public Property Purchase_Quantity() As String
        Get
            Return _purchasequantity
        End Get
        Set(ByVal value As String)
            _purchasequantity = value
        End Set
    End Property
    Public Property Selling_Date() As String
        Get
            Return _selldate
        End Get
        Set(ByVal value As String)
            _selldate = value
        End Set
    End Property
    Public Property Selling_Price() As String
        Get
            Return _sellprice
        End Get
        Set(ByVal value As String)
            _sellprice = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _stocks, the eighth constructor argument, so the field name and the property name
    ''' differ.
    ''' </summary>
    Public Property Shares_Sold() As String
        Get
            Return _stocks
        End Get
        Set(ByVal value As String)
            _stocks = value
        End Set
    End Property
    Public Property No_of_Days() As String
        Get
            Return _days
        End Get
        Set(ByVal value As String)
            _days = value
        End Set
    End Property
    Public Property Percentage_Change() As String
        Get
            Return _change
        End Get
        Set(ByVal value As String)
            _change = value
        End Set
    End Property
    Public Property Profit_Loss() As String
        Get
            Return _profit
        End Get
        Set(ByVal value As String)
            _profit = value
        End Set
    End Property
End Class
''' <summary>
''' Same eleven-slot layout as SoldPosition, but the sixth and seventh arguments go to
''' Last_Trade_Date and Last_Trade_Price, and two separate change values are kept side by side.
''' </summary>
Public Class OpenPosition
    ''' <summary>
    ''' _realchange and _change are distinct fields: the first is exposed as Latest_Change and the
    ''' second as Total_Change, so only the property names tell the two apart.
    ''' </summary>
    Private _symbol, _name, _purchasedate, _purchaseprice, _purchasequantity, _lastdate, _lastprice, _days, _realchange, _change, _profit As String
    ''' <summary>
    ''' Here s8 is the day count, s9 feeds Latest_Change and s10 feeds Total_Change. In SoldPosition
    ''' s8 is the share count, so an argument list cannot be reused between the two constructors
    ''' without reordering it.
    ''' </summary>
    Public Sub New(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String, ByVal s4 As String, ByVal s5 As String, ByVal s6 As String, ByVal s7 As String, ByVal s8 As String, ByVal s9 As String, ByVal s10 As String, ByVal s11 As String)
        _symbol = s1
        _name = s2
        _purchasedate = s3
        _purchaseprice = s4
        _purchasequantity = s5
        _lastdate = s6
        _lastprice = s7
        _days = s8
        _realchange = s9
        _change = s10
        _profit = s11
    End Sub
    Public Property Symbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal value As String)
            _symbol = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Purchase_Date() As String
        Get
            Return _purchasedate
        End Get
        Set(ByVal value As String)
            _purchasedate = value
        End Set
    End Property
    Public Property Purchase_Price() As String
        Get
            Return _purchaseprice
        End Get
        Set(ByVal value As String)
            _purchaseprice = value
        End Set
    End Property
    Public Property Purchase_Quantity() As String
        Get
            Return _purchasequantity
        End Get
        Set(ByVal value As String)
            _purchasequantity = value
        End Set
    End Property
    Public Property Last_Trade_Date() As String
        Get
            Return _lastdate
        End Get
        Set(ByVal value As String)
            _lastdate = value
        End Set
    End Property
    Public Property Last_Trade_Price() As String
        Get
            Return _lastprice
        End Get
        Set(ByVal value As String)
            _lastprice = value
        End Set
    End Property
    Public Property No_of_Days() As String
        Get
            Return _days
        End Get
        Set(ByVal value As String)
            _days = value
        End Set
    End Property
    ''' <summary>
    ''' Reads _realchange, which holds the ninth constructor argument.
    ''' </summary>
    Public Property Latest_Change() As String
        Get
            Return _realchange
        End Get
        Set(ByVal value As String)
            _realchange = value
        End Set
    End Property
    ''' <summary>
    ''' Reads _change, the tenth constructor argument, not _realchange.
    ''' </summary>
    Public Property Total_Change() As String
        Get
            Return _change
        End Get
        Set(ByVal value As String)
            _change = value
        End Set
    End Property
    Public Property Profit_Loss() As String
        Get
            Return _profit
        End Get
        Set(ByVal value As String)
            _profit = value
        End Set
    End Property
End Class
''' <summary>
''' Eleven text values for one symbol: its listing date and price, a day count, the previous close,
''' the latest price, high and low, and two change figures.
''' </summary>
Public Class WatchlistEntry
    Private _symbol, _name, _adddate, _addprice, _days, _priceyesterday, _pricetoday, _highlimit, _lowlimit, _changetoday, _totalchange As String
    ''' <summary>
    ''' s5 is the day count, which comes earlier here than in the position classes, and s6 is the
    ''' previous close. s8 and s9 go to _highlimit and _lowlimit, which are read back as Latest_High
    ''' and Latest_Low.
    ''' </summary>
    Public Sub New(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String, ByVal s4 As String, ByVal s5 As String, ByVal s6 As String, ByVal s7 As String, ByVal s8 As String, ByVal s9 As String, ByVal s10 As String, ByVal s11 As String)
        _symbol = s1
        _name = s2
        _adddate = s3
        _addprice = s4
        _days = s5
        _priceyesterday = s6
        _pricetoday = s7
        _highlimit = s8
        _lowlimit = s9
        _changetoday = s10
        _totalchange = s11
    End Sub
    Public Property Symbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal value As String)
            _symbol = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Listing_Date() As String
        Get
            Return _adddate
        End Get
        Set(ByVal value As String)
            _adddate = value
        End Set
    End Property
    Public Property Listing_Price() As String
        Get
            Return _addprice
        End Get
        Set(ByVal value As String)
            _addprice = value
        End Set
    End Property
    Public Property No_of_Days() As String
        Get
            Return _days
        End Get
        Set(ByVal value As String)
            _days = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _priceyesterday, which holds the sixth constructor argument.
    ''' </summary>
    Public Property Previous_Close() As String
        Get
            Return _priceyesterday
        End Get
        Set(ByVal value As String)
            _priceyesterday = value
        End Set
    End Property
    Public Property Latest_Price() As String
        Get
            Return _pricetoday
        End Get
        Set(ByVal value As String)
            _pricetoday = value
        End Set
    End Property
    Public Property Latest_High() As String
        Get
            Return _highlimit
        End Get
        Set(ByVal value As String)
            _highlimit = value
        End Set
    End Property
    Public Property Latest_Low() As String
        Get
            Return _lowlimit
        End Get
        Set(ByVal value As String)
            _lowlimit = value
        End Set
    End Property
    Public Property Latest_Change() As String
        Get
            Return _changetoday
        End Get
        Set(ByVal value As String)
            _changetoday = value
        End Set
    End Property
    Public Property Total_Change() As String
        Get
            Return _totalchange
        End Get
        Set(ByVal value As String)
            _totalchange = value
        End Set
    End Property
End Class
''' <summary>
''' Pairs a symbol with its name, taking s1 and s2 in that order.
''' </summary>
Public Class SymbolInfo
    Private _symbol, _name As String
    Public Sub New(ByVal s1 As String, ByVal s2 As String)
        _symbol = s1
        _name = s2
    End Sub
    Public Property Symbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal value As String)
            _symbol = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
End Class
''' <summary>
''' Holds four text values (symbol, name, exchange and type), filled from s1 to s4 in that order.
''' </summary>
Public Class SymbolSearchResult
    Private _symbol, _name, _exchange, _type As String
    Public Sub New(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String, ByVal s4 As String)
        _symbol = s1
        _name = s2
        _exchange = s3
        _type = s4
    End Sub
    Public Property Symbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal value As String)
            _symbol = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Exchange() As String
        Get
            Return _exchange
        End Get
        Set(ByVal value As String)
            _exchange = value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property
End Class
''' <summary>
''' Unlike the other classes, this one takes a Date as its first argument and keeps only its text
''' form.
''' </summary>
Public Class NewsItem
    Private _pubdate, _title As String
    Public Sub New(ByVal s1 As Date, ByVal s2 As String)
        ' CStr formats the Date with the current culture's short date and long time patterns and
        ' leaves out the time part when it is midnight. The stored text therefore depends on the
        ' machine's regional settings, and comparing two such strings does not compare the dates.
        _pubdate = CStr(s1)
        _title = s2
    End Sub
    ''' <summary>
    ''' Both the getter and the setter work on the string, so a value set later is neither reparsed
    ''' nor reformatted as a date.
    ''' </summary>
    Public Property Publication_Date() As String
        Get
            Return _pubdate
        End Get
        Set(ByVal value As String)
            _pubdate = value
        End Set
    End Property
    Public Property Headline() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
End Class
''' <summary>
''' Same eleven-slot layout as WatchlistEntry, except that the sixth argument is a date exposed as
''' Latest_Date, where WatchlistEntry keeps the previous close.
''' </summary>
Public Class TrackedStock
    Private _symbol, _name, _adddate, _addprice, _days, _lastdate, _pricetoday, _highlimit, _lowlimit, _changetoday, _totalchange As String
    ''' <summary>
    ''' s6 goes to _lastdate. Every other argument lands in the same slot as in WatchlistEntry's
    ''' constructor, so the two classes can be built from argument lists that differ only in s6.
    ''' </summary>
    Public Sub New(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String, ByVal s4 As String, ByVal s5 As String, ByVal s6 As String, ByVal s7 As String, ByVal s8 As String, ByVal s9 As String, ByVal s10 As String, ByVal s11 As String)
        _symbol = s1
        _name = s2
        _adddate = s3
        _addprice = s4
        _days = s5
        _lastdate = s6
        _pricetoday = s7
        _highlimit = s8
        _lowlimit = s9
        _changetoday = s10
        _totalchange = s11
    End Sub
    Public Property Symbol() As String
        Get
            Return _symbol
        End Get
        Set(ByVal value As String)
            _symbol = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Listing_Date() As String
        Get
            Return _adddate
        End Get
        Set(ByVal value As String)
            _adddate = value
        End Set
    End Property
    Public Property Listing_Price() As String
        Get
            Return _addprice
        End Get
        Set(ByVal value As String)
            _addprice = value
        End Set
    End Property
    Public Property No_of_Days() As String
        Get
            Return _days
        End Get
        Set(ByVal value As String)
            _days = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _lastdate, which holds the sixth constructor argument.
    ''' </summary>
    Public Property Latest_Date() As String
        Get
            Return _lastdate
        End Get
        Set(ByVal value As String)
            _lastdate = value
        End Set
    End Property
    Public Property Latest_Price() As String
        Get
            Return _pricetoday
        End Get
        Set(ByVal value As String)
            _pricetoday = value
        End Set
    End Property
    Public Property Latest_High() As String
        Get
            Return _highlimit
        End Get
        Set(ByVal value As String)
            _highlimit = value
        End Set
    End Property
    Public Property Latest_Low() As String
        Get
            Return _lowlimit
        End Get
        Set(ByVal value As String)
            _lowlimit = value
        End Set
    End Property
    Public Property Latest_Change() As String
        Get
            Return _changetoday
        End Get
        Set(ByVal value As String)
            _changetoday = value
        End Set
    End Property
    Public Property Total_Change() As String
        Get
            Return _totalchange
        End Get
        Set(ByVal value As String)
            _totalchange = value
        End Set
    End Property
End Class
''' <summary>
''' Pairs a news category with a feed address. Both are plain text, and neither is checked or
''' fetched here.
''' </summary>
Public Class NewsFeed
    Private _category As String
    Private _link As String
    Public Sub New(ByVal s1 As String, ByVal s2 As String)
        _category = s1
        _link = s2
    End Sub
    Public Property News_Category() As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property
    ''' <summary>
    ''' Reads _link, which holds the second constructor argument.
    ''' </summary>
    Public Property Feed_Address() As String
        Get
            Return _link
        End Get
        Set(ByVal value As String)
            _link = value
        End Set
    End Property
End Class
