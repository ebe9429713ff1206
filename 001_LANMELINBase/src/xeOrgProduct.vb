''' <summary>
''' Holds one row of the orgProduct table as an xeObject whose base is built with that table name,
''' ProductID as key column and a key value. Each property setter stores its field and passes the
''' property name and new value to the inherited EstablecerPropiedad. The ProductID setter also
''' rebuilds FiltroBase. Outside Naciendo, the TaxTypeID setter reloads TipoImpuesto and derives
''' TaxPerc from it. ObtenerConversionUnidadBase converts a quantity through the ConversionesUnidad
''' list with respect to the product's Unit. The shared Productos list is searched in memory by
''' ProductoID and ProductoClave before they build an instance from an ID or query the table by key.
''' </summary>
Public Class xeOrgProduct
    Inherits xeObject

#Region "Miembros"

    Private _ProductID As Long
    Private _AltID As Long
    Private _ProductIDServer As Long
    Private _ProductTypeID As Long
    Private _ProductKey As String
    Private _Category1 As String
    Private _Category2 As String
    Private _Category3 As String
    Private _Category4 As String
    Private _ProductName As String
    Private _ProductDescription As String
    Private _Waranty As String
    Private _ProductVolume As Double
    Private _AvailableForSale As Boolean
    Private _NewProduct As Boolean
    Private _CanSaleNegative As Boolean
    Private _SaleProductOnInternet As Boolean
    Private _ProductIsService As Boolean
    Private _ProductIsDemo As Boolean
    Private _ProductIsMatrix As Boolean
    Private _UploadImageToInternet As Boolean
    Private _ApplyGlobalDiscount As Boolean
    ''' <summary>
    ''' Dates such as this one, PricePromoValidFrom, PricePromoValidUntil, DeletedOn and CreatedOn
    ''' are held as String; this class neither parses nor validates them.
    ''' </summary>
    Private _DiscontinuedOn As String
    Private _MainProductPicture As String
    Private _BarCode As String
    Private _Unit As String
    Private _UnitSale As String
    Private _UnitBuy As String
    Private _BuyingUnits As Long
    Private _QtyMinimum As Double
    Private _CostPrice As Double
    Private _SalePriceTypeID As Integer
    Private _PriceList As Double
    Private _PricePromo As Double
    Private _PricePromoValidFrom As String
    Private _PricePromoValidUntil As String
    Private _PromoTypeID As Integer
    ''' <summary>
    ''' Percentages here and in TaxPerc, CustomTaxPerc and RetentionPerc are held as String and
    ''' stored exactly as given, with no numeric parsing or range check in this class.
    ''' </summary>
    Private _CommissionPerc As String
    Private _TimeDuration As Long
    Private _CurrencyID As Long
    Private _TaxTypeID As Integer
    ''' <summary>
    ''' Can be written by its own setter, by the TaxTypeID setter and by both constructors; each of
    ''' these writes goes through the TaxPerc property, so EstablecerPropiedad sees every change.
    ''' </summary>
    Private _TaxPerc As String
    Private _CustomTaxPerc As String
    Private _CustomFee As Double
    Private _RetentionTypeID As Long
    Private _RetentionPerc As String
    Private _SupplierDiscount As String
    Private _SupplierExtraCosts As String
    Private _MatrixCriteria1 As Long
    Private _MatrixCriteria2 As Long
    Private _MatrixParentProductID As Long
    Private _WeeksToDeliver As String
    Private _SortNumber As Long
    Private _AccountingNumber As Long
    Private _UserID As Long
    Private _DeletedOn As String
    Private _DeletedBy As Long
    Private _CreatedBy As Long
    Private _CreatedOn As String
    Private _AllowDelete As Boolean
    Private _WarantyQuantity As Long
    Private _WarantyPeriodID As Long
    Private _QtyMax As Double
    Private _CountryID As Long
    Private _ExpirationMonthTime As Long
    Private _ResIDProductName As Long
    Private _ProductCategoryID As Long
    Private _VersionSync As Long
    Private _GTIN As String
    Private _ZoneID As Long
    Private _Waste As String
    Private _ProductBuy As Boolean
    Private _ProductSale As Boolean
    Private _ApplyCustomerDiscount As Boolean
    Private _ProductShortName As String
    Private _RackName As String
    Private _ProductPresentation As String
    Private _SKUCode As String
    Private _DiscountPerLineNotAllowed As Boolean
    Private _URL As String
    Private _ReorderEveryXDays As Integer
    Private _Custom1 As String
    Private _Custom2 As String
    Private _QtyPerBox As Long
    Private _BoxesPerPallet As Long
    Private _UseSerialNumber As Boolean
    Private _UseLot As Boolean
    Private _MustBeSynchronized As Boolean
    Private _UseProductImport As Boolean
    Private _MatrixID1 As Long
    Private _MatrixID2 As Long
    Private _SegmentoCAT1 As String
    Private _SegmentoCAT2 As String
    Private _SegmentoPROD As String
    Private _SalesUp As Boolean
    Private _Cuota As Double
    Private _CuotaIVAsIEPS As Boolean
    ''' <summary>
    ''' A public field rather than a property, so assigning it directly calls no EstablecerPropiedad
    ''' and leaves TaxPerc as it was. Only the constructors and the TaxTypeID setter replace it in
    ''' this class.
    ''' </summary>
    Public TipoImpuesto As xeEngTaxType
    Private _ClaveProdServ As String
    Private _ClaveUnidad As String
    ''' <summary>
    ''' Read only by ObtenerConversionUnidadBase. It must hold a list before that call; a Nothing
    ''' value makes the For Each throw, and the method then returns through its error path.
    ''' </summary>
    Public ConversionesUnidad As List(Of xeOrgProductUnitConversion)

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Besides storing the key, the setter replaces FiltroBase with an equality condition on the
    ''' new ID, so the base object's filter always follows the latest ProductID assigned.
    ''' </summary>
    Public Property ProductID() As Long
        Get
            Return _ProductID
        End Get
        Set(ByVal value As Long)
            _ProductID = value
            EstablecerPropiedad("ProductID", _ProductID)

            ' The empty quote argument builds the condition without quotes because the ID is
            ' numeric; ProductoClave passes "'" instead for its text key.
            Me.FiltroBase = NucleoBaseDatos.GeneradorSQL.InCondicion("ProductID", _ProductID, "", "=")

        End Set
    End Property

    ''' <summary>
    ''' Like each property below except TaxTypeID, the setter only stores the field and reports the
    ''' property name and value through EstablecerPropiedad; no validation or derived update
    ''' happens.
    ''' </summary>
    Public Property AltID() As Long
        Get
            Return _AltID
        End Get
        Set(ByVal value As Long)
            _AltID = value
            EstablecerPropiedad("AltID", _AltID)
        End Set
    End Property

    Public Property ProductIDServer() As Long
        Get
            Return _ProductIDServer
        End Get
        Set(ByVal value As Long)
            _ProductIDServer = value
            EstablecerPropiedad("ProductIDServer", _ProductIDServer)
        End Set
    End Property

    Public Property ProductTypeID() As Long
        Get
            Return _ProductTypeID
        End Get
        Set(ByVal value As Long)
            _ProductTypeID = value
            EstablecerPropiedad("ProductTypeID", _ProductTypeID)
        End Set
    End Property

    ''' <summary>
    ''' ProductoClave compares this value with its argument when it searches Productos, and it
    ''' queries the ProductKey column with the same text when no cached product matches.
    ''' </summary>
    Public Property ProductKey() As String
        Get
            Return _ProductKey
        End Get
        Set(ByVal value As String)
            _ProductKey = value
            EstablecerPropiedad("ProductKey", _ProductKey)
        End Set
    End Property

    Public Property Category1() As String
        Get
            Return _Category1
        End Get
        Set(ByVal value As String)
            _Category1 = value
            EstablecerPropiedad("Category1", _Category1)
        End Set
    End Property

    Public Property Category2() As String
        Get
            Return _Category2
        End Get
        Set(ByVal value As String)
            _Category2 = value
            EstablecerPropiedad("Category2", _Category2)
        End Set
    End Property

    Public Property Category3() As String
        Get
            Return _Category3
        End Get
        Set(ByVal value As String)
            _Category3 = value
            EstablecerPropiedad("Category3", _Category3)
        End Set
    End Property

    Public Property Category4() As String
        Get
            Return _Category4
        End Get
        Set(ByVal value As String)
            _Category4 = value
            EstablecerPropiedad("Category4", _Category4)
        End Set
    End Property

    Public Property ProductName() As String
        Get
            Return _ProductName
        End Get
        Set(ByVal value As String)
            _ProductName = value
            EstablecerPropiedad("ProductName", _ProductName)
        End Set
    End Property

    Public Property ProductDescription() As String
        Get
            Return _ProductDescription
        End Get
        Set(ByVal value As String)
            _ProductDescription = value
            EstablecerPropiedad("ProductDescription", _ProductDescription)
        End Set
    End Property

    Public Property Waranty() As String
        Get
            Return _Waranty
        End Get
        Set(ByVal value As String)
            _Waranty = value
            EstablecerPropiedad("Waranty", _Waranty)
        End Set
    End Property

    Public Property ProductVolume() As Double
        Get
            Return _ProductVolume
        End Get
        Set(ByVal value As Double)
            _ProductVolume = value
            EstablecerPropiedad("ProductVolume", _ProductVolume)
        End Set
    End Property

    Public Property AvailableForSale() As Boolean
        Get
            Return _AvailableForSale
        End Get
        Set(ByVal value As Boolean)
            _AvailableForSale = value
            EstablecerPropiedad("AvailableForSale", _AvailableForSale)
        End Set
    End Property

    Public Property NewProduct() As Boolean
        Get
            Return _NewProduct
        End Get
        Set(ByVal value As Boolean)
            _NewProduct = value
            EstablecerPropiedad("NewProduct", _NewProduct)
        End Set
    End Property

    Public Property CanSaleNegative() As Boolean
        Get
            Return _CanSaleNegative
        End Get
        Set(ByVal value As Boolean)
            _CanSaleNegative = value
            EstablecerPropiedad("CanSaleNegative", _CanSaleNegative)
        End Set
    End Property

    Public Property SaleProductOnInternet() As Boolean
        Get
            Return _SaleProductOnInternet
        End Get
        Set(ByVal value As Boolean)
            _SaleProductOnInternet = value
            EstablecerPropiedad("SaleProductOnInternet", _SaleProductOnInternet)
        End Set
    End Property

    Public Property ProductIsService() As Boolean
        Get
            Return _ProductIsService
        End Get
        Set(ByVal value As Boolean)
            _ProductIsService = value
            EstablecerPropiedad("ProductIsService", _ProductIsService)
        End Set
    End Property

    Public Property ProductIsDemo() As Boolean
        Get
            Return _ProductIsDemo
        End Get
        Set(ByVal value As Boolean)
            _ProductIsDemo = value
            EstablecerPropiedad("ProductIsDemo", _ProductIsDemo)
        End Set
    End Property

    Public Property ProductIsMatrix() As Boolean
        Get
            Return _ProductIsMatrix
        End Get
        Set(ByVal value As Boolean)
            _ProductIsMatrix = value
            EstablecerPropiedad("ProductIsMatrix", _ProductIsMatrix)
        End Set
    End Property

    Public Property UploadImageToInternet() As Boolean
        Get
            Return _UploadImageToInternet
        End Get
        Set(ByVal value As Boolean)
            _UploadImageToInternet = value
            EstablecerPropiedad("UploadImageToInternet", _UploadImageToInternet)
        End Set
    End Property

    Public Property ApplyGlobalDiscount() As Boolean
        Get
            Return _ApplyGlobalDiscount
        End Get
        Set(ByVal value As Boolean)
            _ApplyGlobalDiscount = value
            EstablecerPropiedad("ApplyGlobalDiscount", _ApplyGlobalDiscount)
        End Set
    End Property

    Public Property DiscontinuedOn() As String
        Get
            Return _DiscontinuedOn
        End Get
        Set(ByVal value As String)
            _DiscontinuedOn = value
            EstablecerPropiedad("DiscontinuedOn", _DiscontinuedOn)
        End Set
    End Property

    Public Property MainProductPicture() As String
        Get
            Return _MainProductPicture
        End Get
        Set(ByVal value As String)
            _MainProductPicture = value
            EstablecerPropiedad("MainProductPicture", _MainProductPicture)
        End Set
    End Property

    Public Property BarCode() As String
        Get
            Return _BarCode
        End Get
        Set(ByVal value As String)
            _BarCode = value
            EstablecerPropiedad("BarCode", _BarCode)
        End Set
    End Property

    ''' <summary>
    ''' Serves as the reference unit in ObtenerConversionUnidadBase: changing it changes which
    ''' entries of ConversionesUnidad match, and therefore which conversion, if any, is applied.
    ''' </summary>
    Public Property Unit() As String
        Get
            Return _Unit
        End Get
        Set(ByVal value As String)
            _Unit = value
            EstablecerPropiedad("Unit", _Unit)
        End Set
    End Property

    Public Property UnitSale() As String
        Get
            Return _UnitSale
        End Get
        Set(ByVal value As String)
            _UnitSale = value
            EstablecerPropiedad("UnitSale", _UnitSale)
        End Set
    End Property

    Public Property UnitBuy() As String
        Get
            Return _UnitBuy
        End Get
        Set(ByVal value As String)
            _UnitBuy = value
            EstablecerPropiedad("UnitBuy", _UnitBuy)
        End Set
    End Property

    Public Property BuyingUnits() As Long
        Get
            Return _BuyingUnits
        End Get
        Set(ByVal value As Long)
            _BuyingUnits = value
            EstablecerPropiedad("BuyingUnits", _BuyingUnits)
        End Set
    End Property

    ''' <summary>
    ''' No code here ties QtyMinimum to QtyMax or to zero; any Double, negative included, is stored
    ''' and reported as given.
    ''' </summary>
    Public Property QtyMinimum() As Double
        Get
            Return _QtyMinimum
        End Get
        Set(ByVal value As Double)
            _QtyMinimum = value
            EstablecerPropiedad("QtyMinimum", _QtyMinimum)
        End Set
    End Property

    Public Property CostPrice() As Double
        Get
            Return _CostPrice
        End Get
        Set(ByVal value As Double)
            _CostPrice = value
            EstablecerPropiedad("CostPrice", _CostPrice)
        End Set
    End Property

    Public Property SalePriceTypeID() As Integer
        Get
            Return _SalePriceTypeID
        End Get
        Set(ByVal value As Integer)
            _SalePriceTypeID = value
            EstablecerPropiedad("SalePriceTypeID", _SalePriceTypeID)
        End Set
    End Property

    Public Property PriceList() As Double
        Get
            Return _PriceList
        End Get
        Set(ByVal value As Double)
            _PriceList = value
            EstablecerPropiedad("PriceList", _PriceList)
        End Set
    End Property

    ''' <summary>
    ''' PricePromo and its validity strings are stored independently of PriceList; this class does
    ''' not decide which price applies on a given date.
    ''' </summary>
    Public Property PricePromo() As Double
        Get
            Return _PricePromo
        End Get
        Set(ByVal value As Double)
            _PricePromo = value
            EstablecerPropiedad("PricePromo", _PricePromo)
        End Set
    End Property

    Public Property PricePromoValidFrom() As String
        Get
            Return _PricePromoValidFrom
        End Get
        Set(ByVal value As String)
            _PricePromoValidFrom = value
            EstablecerPropiedad("PricePromoValidFrom", _PricePromoValidFrom)
        End Set
    End Property

    Public Property PricePromoValidUntil() As String
        Get
            Return _PricePromoValidUntil
        End Get
        Set(ByVal value As String)
            _PricePromoValidUntil = value
            EstablecerPropiedad("PricePromoValidUntil", _PricePromoValidUntil)
        End Set
    End Property

    Public Property PromoTypeID() As Integer
        Get
            Return _PromoTypeID
        End Get
        Set(ByVal value As Integer)
            _PromoTypeID = value
            EstablecerPropiedad("PromoTypeID", _PromoTypeID)
        End Set
    End Property

    Public Property CommissionPerc() As String
        Get
            Return _CommissionPerc
        End Get
        Set(ByVal value As String)
            _CommissionPerc = value
            EstablecerPropiedad("CommissionPerc", _CommissionPerc)
        End Set
    End Property

    Public Property TimeDuration() As Long
        Get
            Return _TimeDuration
        End Get
        Set(ByVal value As Long)
            _TimeDuration = value
            EstablecerPropiedad("TimeDuration", _TimeDuration)
        End Set
    End Property

    Public Property CurrencyID() As Long
        Get
            Return _CurrencyID
        End Get
        Set(ByVal value As Long)
            _CurrencyID = value
            EstablecerPropiedad("CurrencyID", _CurrencyID)
        End Set
    End Property

    ''' <summary>
    ''' Outside Naciendo, a set also replaces TipoImpuesto and can overwrite TaxPerc. A caller that
    ''' wants its own TaxPerc must therefore assign it after TaxTypeID, not before.
    ''' </summary>
    Public Property TaxTypeID() As Integer
        Get
            Return _TaxTypeID
        End Get
        Set(ByVal value As Integer)
            _TaxTypeID = value
            EstablecerPropiedad("TaxTypeID", _TaxTypeID)
            ' While Naciendo is True, only the field and EstablecerPropiedad run; TipoImpuesto and
            ' TaxPerc keep whatever values they already had.
            If Not Me.Naciendo Then
                ' Zero or a negative ID selects the default tax type. For example, 0 gives
                ' ImpuestoPredeterminado(), while 3 gives New xeEngTaxType(3).
                If _TaxTypeID < 1 Then
                    Me.TipoImpuesto = xeEngTaxType.ImpuestoPredeterminado()
                Else
                    Me.TipoImpuesto = New xeEngTaxType(_TaxTypeID)
                End If
                ' Only detail items whose tax is not a retention copy their TaxPerc here, as in
                ' the constructors and in xeDocDocumentItem. With several such items the last one
                ' wins. With none, TaxPerc keeps its previous value and is not cleared.
                For Each titem As xeEngTaxTypeItem In Me.TipoImpuesto.Detalle
                    If titem.Impuesto.Retention = False Then
                        ' Assigning through the TaxPerc property, not the field, also reports
                        ' TaxPerc to EstablecerPropiedad each time a matching item is found.
                        Me.TaxPerc = titem.TaxPerc
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Takes whatever text it is given. A later TaxTypeID set outside Naciendo replaces it only
    ''' when the new tax type has at least one non-retention item.
    ''' </summary>
    Public Property TaxPerc() As String
        Get
            Return Me._TaxPerc
        End Get
        Set(ByVal value As String)
            Me._TaxPerc = value
            EstablecerPropiedad("TaxPerc", _TaxPerc)
        End Set
    End Property

    Public Property CustomTaxPerc() As String
        Get
            Return _CustomTaxPerc
        End Get
        Set(ByVal value As String)
            _CustomTaxPerc = value
            EstablecerPropiedad("CustomTaxPerc", _CustomTaxPerc)
        End Set
    End Property

    Public Property CustomFee() As Double
        Get
            Return _CustomFee
        End Get
        Set(ByVal value As Double)
            _CustomFee = value
            EstablecerPropiedad("CustomFee", _CustomFee)
        End Set
    End Property

    ''' <summary>
    ''' Independent of TaxTypeID: the tax-type code in this class skips retention items and never
    ''' writes RetentionTypeID or RetentionPerc.
    ''' </summary>
    Public Property RetentionTypeID() As Long
        Get
            Return _RetentionTypeID
        End Get
        Set(ByVal value As Long)
            _RetentionTypeID = value
            EstablecerPropiedad("RetentionTypeID", _RetentionTypeID)
        End Set
    End Property

    Public Property RetentionPerc() As String
        Get
            Return _RetentionPerc
        End Get
        Set(ByVal value As String)
            _RetentionPerc = value
            EstablecerPropiedad("RetentionPerc", _RetentionPerc)
        End Set
    End Property

    Public Property SupplierDiscount() As String
        Get
            Return _SupplierDiscount
        End Get
        Set(ByVal value As String)
            _SupplierDiscount = value
            EstablecerPropiedad("SupplierDiscount", _SupplierDiscount)
        End Set
    End Property

    Public Property SupplierExtraCosts() As String
        Get
            Return _SupplierExtraCosts
        End Get
        Set(ByVal value As String)
            _SupplierExtraCosts = value
            EstablecerPropiedad("SupplierExtraCosts", _SupplierExtraCosts)
        End Set
    End Property

    Public Property MatrixCriteria1() As Long
        Get
            Return _MatrixCriteria1
        End Get
        Set(ByVal value As Long)
            _MatrixCriteria1 = value
            EstablecerPropiedad("MatrixCriteria1", _MatrixCriteria1)
        End Set
    End Property

    Public Property MatrixCriteria2() As Long
        Get
            Return _MatrixCriteria2
        End Get
        Set(ByVal value As Long)
            _MatrixCriteria2 = value
            EstablecerPropiedad("MatrixCriteria2", _MatrixCriteria2)
        End Set
    End Property

    Public Property MatrixParentProductID() As Long
        Get
            Return _MatrixParentProductID
        End Get
        Set(ByVal value As Long)
            _MatrixParentProductID = value
            EstablecerPropiedad("MatrixParentProductID", _MatrixParentProductID)
        End Set
    End Property

    Public Property WeeksToDeliver() As String
        Get
            Return _WeeksToDeliver
        End Get
        Set(ByVal value As String)
            _WeeksToDeliver = value
            EstablecerPropiedad("WeeksToDeliver", _WeeksToDeliver)
        End Set
    End Property

    Public Property SortNumber() As Long
        Get
            Return _SortNumber
        End Get
        Set(ByVal value As Long)
            _SortNumber = value
            EstablecerPropiedad("SortNumber", _SortNumber)
        End Set
    End Property

    Public Property AccountingNumber() As Long
        Get
            Return _AccountingNumber
        End Get
        Set(ByVal value As Long)
            _AccountingNumber = value
            EstablecerPropiedad("AccountingNumber", _AccountingNumber)
        End Set
    End Property

    Public Property UserID() As Long
        Get
            Return _UserID
        End Get
        Set(ByVal value As Long)
            _UserID = value
            EstablecerPropiedad("UserID", _UserID)
        End Set
    End Property

    ''' <summary>
    ''' Stored like any other column. Setting it does not remove the object from Productos or change
    ''' FiltroBase, so lookups can still return a product marked as deleted.
    ''' </summary>
    Public Property DeletedOn() As String
        Get
            Return _DeletedOn
        End Get
        Set(ByVal value As String)
            _DeletedOn = value
            EstablecerPropiedad("DeletedOn", _DeletedOn)
        End Set
    End Property

    Public Property DeletedBy() As Long
        Get
            Return _DeletedBy
        End Get
        Set(ByVal value As Long)
            _DeletedBy = value
            EstablecerPropiedad("DeletedBy", _DeletedBy)
        End Set
    End Property

    Public Property CreatedBy() As Long
        Get
            Return _CreatedBy
        End Get
        Set(ByVal value As Long)
            _CreatedBy = value
            EstablecerPropiedad("CreatedBy", _CreatedBy)
        End Set
    End Property

    Public Property CreatedOn() As String
        Get
            Return _CreatedOn
        End Get
        Set(ByVal value As String)
            _CreatedOn = value
            EstablecerPropiedad("CreatedOn", _CreatedOn)
        End Set
    End Property

    Public Property AllowDelete() As Boolean
        Get
            Return _AllowDelete
        End Get
        Set(ByVal value As Boolean)
            _AllowDelete = value
            EstablecerPropiedad("AllowDelete", _AllowDelete)
        End Set
    End Property

    Public Property WarantyQuantity() As Long
        Get
            Return _WarantyQuantity
        End Get
        Set(ByVal value As Long)
            _WarantyQuantity = value
            EstablecerPropiedad("WarantyQuantity", _WarantyQuantity)
        End Set
    End Property

    Public Property WarantyPeriodID() As Long
        Get
            Return _WarantyPeriodID
        End Get
        Set(ByVal value As Long)
            _WarantyPeriodID = value
            EstablecerPropiedad("WarantyPeriodID", _WarantyPeriodID)
        End Set
    End Property

    Public Property QtyMax() As Double
        Get
            Return _QtyMax
        End Get
        Set(ByVal value As Double)
            _QtyMax = value
            EstablecerPropiedad("QtyMax", _QtyMax)
        End Set
    End Property

    Public Property CountryID() As Long
        Get
            Return _CountryID
        End Get
        Set(ByVal value As Long)
            _CountryID = value
            EstablecerPropiedad("CountryID", _CountryID)
        End Set
    End Property

    Public Property ExpirationMonthTime() As Long
        Get
            Return _ExpirationMonthTime
        End Get
        Set(ByVal value As Long)
            _ExpirationMonthTime = value
            EstablecerPropiedad("ExpirationMonthTime", _ExpirationMonthTime)
        End Set
    End Property

    Public Property ResIDProductName() As Long
        Get
            Return _ResIDProductName
        End Get
        Set(ByVal value As Long)
            _ResIDProductName = value
            EstablecerPropiedad("ResIDProductName", _ResIDProductName)
        End Set
    End Property

    Public Property ProductCategoryID() As Long
        Get
            Return _ProductCategoryID
        End Get
        Set(ByVal value As Long)
            _ProductCategoryID = value
            EstablecerPropiedad("ProductCategoryID", _ProductCategoryID)
        End Set
    End Property

    Public Property VersionSync() As Long
        Get
            Return _VersionSync
        End Get
        Set(ByVal value As Long)
            _VersionSync = value
            EstablecerPropiedad("VersionSync", _VersionSync)
        End Set
    End Property

    Public Property GTIN() As String
        Get
            Return _GTIN
        End Get
        Set(ByVal value As String)
            _GTIN = value
            EstablecerPropiedad("GTIN", _GTIN)
        End Set
    End Property

    Public Property ZoneID() As Long
        Get
            Return Me._ZoneID
        End Get
        Set(ByVal value As Long)
            Me._ZoneID = value
            EstablecerPropiedad("ZoneID", _ZoneID)

        End Set
    End Property

    Public Property Waste() As String
        Get
            Return _Waste
        End Get
        Set(ByVal value As String)
            _Waste = value
            EstablecerPropiedad("Waste", _Waste)
        End Set
    End Property

    Public Property ProductBuy() As Boolean
        Get
            Return _ProductBuy
        End Get
        Set(ByVal value As Boolean)
            _ProductBuy = value
            EstablecerPropiedad("ProductBuy", _ProductBuy)
        End Set
    End Property

    Public Property ProductSale() As Boolean
        Get
            Return _ProductSale
        End Get
        Set(ByVal value As Boolean)
            _ProductSale = value
            EstablecerPropiedad("ProductSale", _ProductSale)
        End Set
    End Property

    Public Property ApplyCustomerDiscount() As Boolean
        Get
            Return _ApplyCustomerDiscount
        End Get
        Set(ByVal value As Boolean)
            _ApplyCustomerDiscount = value
            EstablecerPropiedad("ApplyCustomerDiscount", _ApplyCustomerDiscount)
        End Set
    End Property

    Public Property ProductShortName() As String
        Get
            Return _ProductShortName
        End Get
        Set(ByVal value As String)
            _ProductShortName = value
            EstablecerPropiedad("ProductShortName", _ProductShortName)
        End Set
    End Property

    Public Property RackName() As String
        Get
            Return _RackName
        End Get
        Set(ByVal value As String)
            _RackName = value
            EstablecerPropiedad("RackName", _RackName)
        End Set
    End Property

    Public Property ProductPresentation() As String
        Get
            Return _ProductPresentation
        End Get
        Set(ByVal value As String)
            _ProductPresentation = value
            EstablecerPropiedad("ProductPresentation", _ProductPresentation)
        End Set
    End Property

    Public Property SKUCode() As String
        Get
            Return _SKUCode
        End Get
        Set(ByVal value As String)
            _SKUCode = value
            EstablecerPropiedad("SKUCode", _SKUCode)
        End Set
    End Property

    Public Property DiscountPerLineNotAllowed() As Boolean
        Get
            Return _DiscountPerLineNotAllowed
        End Get
        Set(ByVal value As Boolean)
            _DiscountPerLineNotAllowed = value
            EstablecerPropiedad("DiscountPerLineNotAllowed", _DiscountPerLineNotAllowed)
        End Set
    End Property

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
            EstablecerPropiedad("URL", _URL)
        End Set
    End Property

    Public Property ReorderEveryXDays() As Integer
        Get
            Return _ReorderEveryXDays
        End Get
        Set(ByVal value As Integer)
            _ReorderEveryXDays = value
            EstablecerPropiedad("ReorderEveryXDays", _ReorderEveryXDays)
        End Set
    End Property

    Public Property Custom1() As String
        Get
            Return _Custom1
        End Get
        Set(ByVal value As String)
            _Custom1 = value
            EstablecerPropiedad("Custom1", _Custom1)
        End Set
    End Property

    Public Property Custom2() As String
        Get
            Return _Custom2
        End Get
        Set(ByVal value As String)
            _Custom2 = value
            EstablecerPropiedad("Custom2", _Custom2)
        End Set
    End Property

    Public Property QtyPerBox() As Long
        Get
            Return _QtyPerBox
        End Get
        Set(ByVal value As Long)
            _QtyPerBox = value
            EstablecerPropiedad("QtyPerBox", _QtyPerBox)
        End Set
    End Property

    Public Property BoxesPerPallet() As Long
        Get
            Return _BoxesPerPallet
        End Get
        Set(ByVal value As Long)
            _BoxesPerPallet = value
            EstablecerPropiedad("BoxesPerPallet", _BoxesPerPallet)
        End Set
    End Property

    Public Property UseSerialNumber() As Boolean
        Get
            Return _UseSerialNumber
        End Get
        Set(ByVal value As Boolean)
            _UseSerialNumber = value
            EstablecerPropiedad("UseSerialNumber", _UseSerialNumber)
        End Set
    End Property

    Public Property UseLot() As Boolean
        Get
            Return _UseLot
        End Get
        Set(ByVal value As Boolean)
            _UseLot = value
            EstablecerPropiedad("UseLot", _UseLot)
        End Set
    End Property

    Public Property MustBeSynchronized() As Boolean
        Get
            Return _MustBeSynchronized
        End Get
        Set(ByVal value As Boolean)
            _MustBeSynchronized = value
            EstablecerPropiedad("MustBeSynchronized", _MustBeSynchronized)
        End Set
    End Property

    Public Property UseProductImport() As Boolean
        Get
            Return _UseProductImport
        End Get
        Set(ByVal value As Boolean)
            _UseProductImport = value
            EstablecerPropiedad("UseProductImport", _UseProductImport)
        End Set
    End Property

    Public Property MatrixID1() As Long
        Get
            Return _MatrixID1
        End Get
        Set(ByVal value As Long)
            _MatrixID1 = value
            EstablecerPropiedad("MatrixID1", _MatrixID1)
        End Set
    End Property

    Public Property MatrixID2() As Long
        Get
            Return _MatrixID2
        End Get
        Set(ByVal value As Long)
            _MatrixID2 = value
            EstablecerPropiedad("MatrixID2", _MatrixID2)
        End Set
    End Property

    Public Property SegmentoCAT1() As String
        Get
            Return _SegmentoCAT1
        End Get
        Set(ByVal value As String)
            _SegmentoCAT1 = value
            EstablecerPropiedad("SegmentoCAT1", _SegmentoCAT1)
        End Set
    End Property

    Public Property SegmentoCAT2() As String
        Get
            Return _SegmentoCAT2
        End Get
        Set(ByVal value As String)
            _SegmentoCAT2 = value
            EstablecerPropiedad("SegmentoCAT2", _SegmentoCAT2)
        End Set
    End Property

    Public Property SegmentoPROD() As String
        Get
            Return _SegmentoPROD
        End Get
        Set(ByVal value As String)
            _SegmentoPROD = value
            EstablecerPropiedad("SegmentoPROD", _SegmentoPROD)
        End Set
    End Property

    Public Property SalesUp() As Boolean
        Get
            Return _SalesUp
        End Get
        Set(ByVal value As Boolean)
            _SalesUp = value
            EstablecerPropiedad("SalesUp", _SalesUp)
        End Set
    End Property

    Public Property Cuota() As Double
        Get
            Return _Cuota
        End Get
        Set(ByVal value As Double)
            _Cuota = value
            EstablecerPropiedad("Cuota", _Cuota)
        End Set
    End Property

    Public Property CuotaIVAsIEPS() As Boolean
        Get
            Return _CuotaIVAsIEPS
        End Get
        Set(ByVal value As Boolean)
            _CuotaIVAsIEPS = value
            EstablecerPropiedad("CuotaIVAsIEPS", _CuotaIVAsIEPS)
        End Set
    End Property

    Public Property ClaveProdServ() As String
        Get
            Return Me._ClaveProdServ
        End Get
        Set(ByVal value As String)
            Me._ClaveProdServ = value
            EstablecerPropiedad("ClaveProdServ", _ClaveProdServ)
        End Set
    End Property

    Public Property ClaveUnidad() As String
        Get
            Return Me._ClaveUnidad
        End Get
        Set(ByVal value As String)
            Me._ClaveUnidad = value
            EstablecerPropiedad("ClaveUnidad", _ClaveUnidad)
        End Set
    End Property

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Builds a product with key value 0. Unlike the ID constructor and the TaxTypeID setter, it
    ''' passes _TaxTypeID straight to New xeEngTaxType, with no switch to ImpuestoPredeterminado for
    ''' values below 1.
    ''' </summary>
    Public Sub New()
        MyBase.New("orgProduct", "ProductID", 0)

        ' Any exception from the tax lookup goes to ProcesarExcepcion inside this constructor, so
        ' construction still completes, with TipoImpuesto or TaxPerc possibly left unset.
        Try
            Me.TipoImpuesto = New xeEngTaxType(Me._TaxTypeID)
            ' Like the TaxTypeID setter and the ID constructor, this loop takes TaxPerc from the
            ' items that are not retentions, and the last such item wins.
            For Each titem As xeEngTaxTypeItem In Me.TipoImpuesto.Detalle
                If titem.Impuesto.Retention = False Then
                    Me.TaxPerc = titem.TaxPerc
                End If
            Next
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgProduct.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the ID to the base as the key value, then derives TipoImpuesto from TaxTypeID as it
    ''' stands after the base constructor has run.
    ''' </summary>
    Public Sub New(ByVal lProductID As Long)
        MyBase.New("orgProduct", "ProductID", lProductID)

        Try
            ' Tests the property here and uses the field on the next branch; both hold the same
            ' value, since the getter returns the field.
            If Me.TaxTypeID < 1 Then
                Me.TipoImpuesto = xeEngTaxType.ImpuestoPredeterminado()
            Else
                Me.TipoImpuesto = New xeEngTaxType(Me._TaxTypeID)
            End If
            ' When no tax type was produced, the method returns early and TaxPerc keeps the value
            ' it had after base construction.
            If IsNothing(Me.TipoImpuesto) Then
                Return
            End If
            For Each titem As xeEngTaxTypeItem In Me.TipoImpuesto.Detalle
                If titem.Impuesto.Retention = False Then
                    Me.TaxPerc = titem.TaxPerc
                End If
            Next
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgProduct.New", False, Nothing, False)
        End Try
    End Sub

#End Region

#Region "Funciones de conversion"

    ''' <summary>
    ''' Converts dCantidad1, given in sUnidad1, with the first conversion in ConversionesUnidad that
    ''' links sUnidad1 with the product's Unit in either direction. The arithmetic is left to that
    ''' conversion's ObtenerConversion.
    ''' </summary>
    Public Function ObtenerConversionUnidadBase(ByVal dCantidad1 As Double, ByVal sUnidad1 As String) As Double
        Dim dConversion As Double
        Try
            ' The list is scanned in order and the first matching pair wins, so any later entry
            ' for the same pair of units is never used.
            For Each conv In Me.ConversionesUnidad
                'Si la unidad del producto es igual a la siguiente/anterior
                If (Me.Unit = conv.Unit1 AndAlso sUnidad1 = conv.Unit2) OrElse
                            (Me.Unit = conv.Unit2 AndAlso sUnidad1 = conv.Unit1) Then
                    ' Example: with Unit "PZA" and a conversion whose Unit1 is "CAJA" and Unit2 is
                    ' "PZA", a call with (2, "CAJA") matches the second clause and returns
                    ' conv.ObtenerConversion(2, "CAJA").
                    dConversion = conv.ObtenerConversion(dCantidad1, sUnidad1)
                    Return dConversion
                End If
            Next

            ' When no conversion links the two units, including an empty list, the quantity comes
            ' back unchanged. For example, (5, "KG") with no KG pair gives 5.
            dConversion = dCantidad1
        Catch ex As Exception
            ' On an error, the result is whatever ProcesarExcepcion returns, converted to Double,
            ' and not a converted quantity.
            dConversion = NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgProduct.ObtenerConversionUnidad", False, Nothing, False)
        End Try
        Return dConversion
    End Function

#End Region

#Region "Metodos Globales"
    ''' <summary>
    ''' Shared by every xeOrgProduct. ProductoID and ProductoClave search it before building from an
    ''' ID or querying the table, so an entry here takes precedence over the database for its ID or
    ''' key. Neither method adds what it builds.
    ''' </summary>
    Public Shared Productos As New List(Of xeOrgProduct)
    ''' <summary>
    ''' Obtiene un producto usando el ID de producto
    ''' </summary>
    ''' <param name="lProductID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ProductoID(ByVal lProductID As Long) As xeOrgProduct
        ' Returns the first cached entry whose ProductID equals lProductID, even when that ID is 0
        ' or negative, before any range check.
        Try
            For Each p In Productos
                If p.ProductID = lProductID Then
                    Return p
                End If
            Next
            ' Only a positive ID reaches this path. A new instance is built on every call and is
            ' not added to Productos, so repeated calls return separate objects.
            If lProductID > 0 Then
                Return New xeOrgProduct(lProductID)
            Else
                ' An ID of zero or below that is not in Productos throws here. The Catch below
                ' turns this into ProcesarExcepcion's return value instead of letting it
                ' propagate.
                Throw New Exception("No se pudo cargar el producto ID " & lProductID)
            End If
        Catch ex As Exception
            ' The result is whatever ProcesarExcepcion gives back, returned as the function's
            ' xeOrgProduct value.
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgProduct.ProductoID", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un producto buscando por la propiedad de llave de producto
    ''' </summary>
    ''' <param name="sProductKey">Llave de producto, puede ser su SKU o código de barras</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ProductoClave(sProductKey As String) As xeOrgProduct
        Dim tt As NucleoBaseDatos.TablaBase
        Dim dt As DataTable
        Try
            ' In Visual Basic a Nothing string compares equal to "", so both a null and an empty
            ' key return Nothing without searching the cache or the table.
            If sProductKey = "" Then
                Return Nothing
            End If

            ' Cached products are matched on ProductKey with the = operator before any database
            ' query; the first match wins.
            For Each p In Productos
                If p.ProductKey = sProductKey Then
                    Return p
                End If
            Next

            ' Reads orgProduct through TablaBase.s and filters it with a single equality condition
            ' on the ProductKey column.
            tt = NucleoBaseDatos.TablaBase.s("orgProduct")
            ' Single quotes in the key are doubled before the value is wrapped in the "'" quote
            ' character, so O'Neil becomes O''Neil inside the condition.
            dt = tt.CrearVista(New String() {NucleoBaseDatos.GeneradorSQL.InCondicion("ProductKey", sProductKey.Replace("'", "''"), "'", "=")}, "Or").Tabla
            ' When several rows share the key, only the first row is used; an empty result returns
            ' Nothing.
            If dt.Rows.Count > 0 Then
                ' Val parses the ProductID text, for example "42" to 42, and the result goes
                ' through ProductoID, which checks Productos again before building from the ID.
                ' Text that Val reads as 0 ends in ProductoID's exception path.
                Return ProductoID(Val(dt.Rows(0)("ProductID").ToString))
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Failures in the query or in the lookup are routed to ProcesarExcepcion, and its
            ' return value is passed back as the result.
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgProduct.ProductoClave", False, Nothing, False)
        End Try
    End Function

#End Region

End Class
