' Models one line of a document as a record of the docDocumentItem table, keyed by DocumentItemID
' and built on xeObject. Each property setter stores its value and reports it to the base through
' EstablecerPropiedad. The DocumentID, ProductID and TaxTypeID setters also load related objects
' (Documento, Producto, TipoImpuesto) unless Naciendo is set. Recalcular chooses the tax type
' through DeterminarTipoImpuesto, recomputes Total, and adds up the tax type's items into TaxPerc
' and RetentionPerc. GuardarPartida runs Recalcular before saving, and Copiar clones a line into
' another document.
Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoLANMELIN.Excepciones

Public Class xeDocDocumentItem
    Inherits xeObject
#Region "Variables"
    Dim _DocumentItemID As Long
    Dim _DocumentID As Long
    Dim _Date As String
    Dim _Quantity As Double
    Dim _ProductID As Long
    Dim _Description As String
    ''' <summary>
    ''' Percentages are held as text; TaxPerc and RetentionPerc are rebuilt by Recalcular from the
    ''' tax type's items.
    ''' </summary>
    Dim _DiscountPerc As String
    Dim _TaxTypeID As Integer
    Dim _TaxPerc As String
    Dim _RetentionPerc As String
    Dim _UnitPrice As Double
    Dim _Total As Double
    Dim _MustBeDelivered As Boolean
    Dim _CostPrice As Double
    Dim _Rack As String
    Dim _Position As String
    Dim _Level As String
    Dim _LineNumber As Integer
    Dim _DeletedOn As String
    Dim _DeletedBy As Long
    Dim _DeliverDocumentItemID As Long
    Dim _ApplyGlobalDiscount As Boolean
    Dim _DescriptionJustifyOrigin As String
    Dim _ProductKey As String
    Dim _ProductSupplierKey As String
    Dim _CostCenterID As Long
    Dim _SupplierBusinessEntityID As Long
    Dim _ExpenseTypeID As Long
    Dim _DateItem As String
    Dim _RetentionTypeID As Long
    Dim _BeginDate As String
    Dim _EndDate As String
    Dim _RealBeginDate As String
    Dim _RealEndDate As String
    Dim _StatusID As Long
    Dim _ContactEmployeeID As Long
    Dim _AssistantEmployeeID As Long
    Dim _WorkAreaID As Long
    Dim _ColorMixDocumentID As Long
    Dim _IsConsigned As Boolean
    Dim _ExpirationDate As String
    Dim _RecoveringDate As String
    Dim _Comments As String
    Dim _DeductiblePerc As String
    Dim _IsBusinessOperation As Boolean
    Dim _Refund As Double
    Dim _CATEGORIA As String
    Dim _Promocion As Long
    Dim _CurrencyID As Long
    Dim _DepotID As Long
    Dim _SerialNumberTo As String
    Dim _SerialNumber As String
    Dim _EmployeeContactID As Long
    Dim _Lot As String
    Dim _QuotationData As String
    Dim _AltID As Long
    Dim _SynchronizedOn As String
    Dim _EAN13Code As String
    Dim _QuantityInventory As Double
    Dim _CorporateAmount As Double
    Dim _ExtraCommission As Double
    Dim _PayrollTypeID As Integer
    Dim _Exento As Double
    Dim _Gravado As Double
    Dim _Unit As String
    Dim _IEPSPerc As String
    Dim _FinancialEntityID As Long
    Dim _Sector As Integer
    Dim _ProductImportID As Long
    Dim _SourceDocumentID As Long
    Dim _MatrixKey1 As String
    Dim _MatrixKey2 As String
    Dim _CantidadGarantia As Double
    Dim _Addenda1 As String
    Dim _Addenda2 As String
    Dim _Addenda3 As String
    Dim _Addenda4 As String
    Dim _Addenda5 As String
    Dim _Addenda6 As String
    Dim _CuentaPredial As String
    Dim _NumSeries As String
    Dim _NumLotes As String

    ''' <summary>
    ''' Related objects kept beside their IDs. The TaxTypeID, ProductID and DocumentID setters fill
    ''' them, and so does the loading constructor. Recalcular and DeterminarTipoImpuesto read them.
    ''' </summary>
    Public TipoImpuesto As xeEngTaxType
    Public Producto As xeOrgProduct
    Public Documento As xeDocDocument
#End Region
#Region "Propiedades"
    ''' <summary>
    ''' Every setter in this region stores the value and passes it to EstablecerPropiedad under the
    ''' property's own name. Only the setters commented here also trigger lookups or recalculation.
    ''' </summary>
    Public Property DocumentItemID As Long
        Get
            Return _DocumentItemID
        End Get
        Set(ByVal lValue As Long)
            _DocumentItemID = lValue
            EstablecerPropiedad("DocumentItemID", _DocumentItemID)
            ' Rebuilds the base filter for the new key; when Copiar resets the key to 0, the
            ' copy's filter is rebuilt for key 0 as well.
            FiltroBase = GeneradorSQL.InCondicion("DocumentItemID", _DocumentItemID)
        End Set
    End Property
    Public Property DocumentID As Long
        Get
            ' An attached document wins: on every read, its DocumentID replaces whatever the field
            ' held.
            If Not IsNothing(Documento) Then
                _DocumentID = Documento.DocumentID
            End If
            Return _DocumentID
        End Get
        Set(ByVal value As Long)
            _DocumentID = value
            EstablecerPropiedad("DocumentID", _DocumentID)
            ' Skipped while Naciendo. Otherwise, an ID below 1 detaches the document, and any
            ' other ID reloads it through DocumentoID.
            If Not Naciendo Then
                If _DocumentID < 1 Then
                    Documento = Nothing
                Else
                    Documento = xeDocDocument.DocumentoID(_DocumentID)
                End If
            End If
        End Set
    End Property
    Public Property [Date] As String
        Get
            Return _Date
        End Get
        Set(ByVal value As String)
            ' Kept as text; when Copiar assigns Now, VB converts the date using the current
            ' culture's format.
            _Date = value
            EstablecerPropiedad("Date", _Date)
        End Set
    End Property
    Public Property Quantity As Double
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Double)
            _Quantity = value
            EstablecerPropiedad("Quantity", _Quantity)
            ' Recomputes Total on every set, even while Naciendo, using whatever UnitPrice holds
            ' at that moment. Quantity 3 with UnitPrice 12.5 gives 37.5, but gives 0 if UnitPrice
            ' is still 0. Unlike UnitPrice, this does not redo the tax choice or the percentages.
            Total = Quantity * UnitPrice
        End Set
    End Property
    Public Property ProductID As Long
        Get
            Return _ProductID
        End Get
        Set(ByVal value As Long)
            _ProductID = value
            EstablecerPropiedad("ProductID", _ProductID)
            ' Outside Naciendo, a positive ID loads a fresh product. An ID of 0 or less keeps the
            ' previous Producto, but the tax choice still reruns and reads Producto.TaxTypeID.
            If Not Naciendo Then
                If _ProductID > 0 Then
                    Producto = New xeOrgProduct(_ProductID)
                End If
                DeterminarTipoImpuesto()
            End If
        End Set
    End Property
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
            EstablecerPropiedad("Description", _Description)
        End Set
    End Property
    Public Property DiscountPerc As String
        Get
            Return _DiscountPerc
        End Get
        Set(ByVal value As String)
            _DiscountPerc = value
            EstablecerPropiedad("DiscountPerc", _DiscountPerc)
        End Set
    End Property
    Public Property TaxTypeID As Integer
        Get
            Return _TaxTypeID
        End Get
        Set(ByVal value As Integer)
            _TaxTypeID = value
            EstablecerPropiedad("TaxTypeID", _TaxTypeID)
            ' Outside Naciendo, 0 selects the default tax type and any other value is fetched by
            ' ID. DeterminarTipoImpuesto relies on this to refresh TipoImpuesto whenever it
            ' assigns TaxTypeID.
            If Not Naciendo Then
                If _TaxTypeID = 0 Then
                    TipoImpuesto = xeEngTaxType.ImpuestoPredeterminado
                Else
                    TipoImpuesto = xeEngTaxType.ObtenerImpuestoID(_TaxTypeID)
                End If
            End If
        End Set
    End Property
    Public Property TaxPerc As String
        Get
            Return _TaxPerc
        End Get
        Set(ByVal value As String)
            _TaxPerc = value
            EstablecerPropiedad("TaxPerc", _TaxPerc)
        End Set
    End Property
    Public Property RetentionPerc As String
        Get
            Return _RetentionPerc
        End Get
        Set(ByVal value As String)
            _RetentionPerc = value
            EstablecerPropiedad("RetentionPerc", _RetentionPerc)
        End Set
    End Property
    Public Property UnitPrice As Double
        Get
            Return _UnitPrice
        End Get
        Set(ByVal value As Double)
            _UnitPrice = value
            EstablecerPropiedad("UnitPrice", _UnitPrice)
            ' A price change reruns the full Recalcular (tax type, total and percentages), not
            ' just the total as Quantity does.
            If Not Naciendo Then
                Recalcular()
            End If
        End Set
    End Property
    Public Property Total As Double
        Get
            Return _Total
        End Get
        Set(ByVal value As Double)
            ' Usually written by Quantity and Recalcular; a value set directly is replaced the
            ' next time either of them runs.
            _Total = value
            EstablecerPropiedad("Total", _Total)
        End Set
    End Property
    Public Property MustBeDelivered As Boolean
        Get
            Return _MustBeDelivered
        End Get
        Set(ByVal value As Boolean)
            _MustBeDelivered = value
            EstablecerPropiedad("MustBeDelivered", _MustBeDelivered)
        End Set
    End Property
    Public Property CostPrice As Double
        Get
            Return _CostPrice
        End Get
        Set(ByVal value As Double)
            _CostPrice = value
            EstablecerPropiedad("CostPrice", _CostPrice)
        End Set
    End Property
    Public Property Rack As String
        Get
            Return _Rack
        End Get
        Set(ByVal value As String)
            _Rack = value
            EstablecerPropiedad("Rack", _Rack)
        End Set
    End Property
    Public Property Position As String
        Get
            Return _Position
        End Get
        Set(ByVal value As String)
            _Position = value
            EstablecerPropiedad("Position", _Position)
        End Set
    End Property
    Public Property Level As String
        Get
            Return _Level
        End Get
        Set(ByVal value As String)
            _Level = value
            EstablecerPropiedad("Level", _Level)
        End Set
    End Property
    Public Property LineNumber As Integer
        Get
            Return _LineNumber
        End Get
        Set(ByVal value As Integer)
            _LineNumber = value
            EstablecerPropiedad("LineNumber", _LineNumber)
        End Set
    End Property
    Public Property DeletedOn As String
        Get
            Return _DeletedOn
        End Get
        Set(ByVal value As String)
            ' Copiar clears DeletedOn and DeletedBy, so a copy of a deleted line starts out
            ' undeleted.
            _DeletedOn = value
            EstablecerPropiedad("DeletedOn", _DeletedOn)
        End Set
    End Property
    Public Property DeletedBy As Long
        Get
            Return _DeletedBy
        End Get
        Set(ByVal value As Long)
            _DeletedBy = value
            EstablecerPropiedad("DeletedBy", _DeletedBy)
        End Set
    End Property
    Public Property DeliverDocumentItemID As Long
        Get
            Return _DeliverDocumentItemID
        End Get
        Set(ByVal value As Long)
            _DeliverDocumentItemID = value
            EstablecerPropiedad("DeliverDocumentItemID", _DeliverDocumentItemID)
        End Set
    End Property
    Public Property ApplyGlobalDiscount As Boolean
        Get
            Return _ApplyGlobalDiscount
        End Get
        Set(ByVal value As Boolean)
            _ApplyGlobalDiscount = value
            EstablecerPropiedad("ApplyGlobalDiscount", _ApplyGlobalDiscount)
        End Set
    End Property
    Public Property DescriptionJustifyOrigin As String
        Get
            Return _DescriptionJustifyOrigin
        End Get
        Set(ByVal value As String)
            _DescriptionJustifyOrigin = value
            EstablecerPropiedad("DescriptionJustifyOrigin", _DescriptionJustifyOrigin)
        End Set
    End Property
    Public Property ProductKey As String
        Get
            Return _ProductKey
        End Get
        Set(ByVal value As String)
            _ProductKey = value
            EstablecerPropiedad("ProductKey", _ProductKey)
        End Set
    End Property
    Public Property ProductSupplierKey As String
        Get
            Return _ProductSupplierKey
        End Get
        Set(ByVal value As String)
            _ProductSupplierKey = value
            EstablecerPropiedad("ProductSupplierKey", _ProductSupplierKey)
        End Set
    End Property
    Public Property CostCenterID As Long
        Get
            Return _CostCenterID
        End Get
        Set(ByVal value As Long)
            _CostCenterID = value
            EstablecerPropiedad("CostCenterID", _CostCenterID)
        End Set
    End Property
    Public Property SupplierBusinessEntityID As Long
        Get
            Return _SupplierBusinessEntityID
        End Get
        Set(ByVal value As Long)
            _SupplierBusinessEntityID = value
            EstablecerPropiedad("SupplierBusinessEntityID", _SupplierBusinessEntityID)
        End Set
    End Property
    Public Property ExpenseTypeID As Long
        Get
            Return _ExpenseTypeID
        End Get
        Set(ByVal value As Long)
            _ExpenseTypeID = value
            EstablecerPropiedad("ExpenseTypeID", _ExpenseTypeID)
        End Set
    End Property
    Public Property DateItem As String
        Get
            Return _DateItem
        End Get
        Set(ByVal value As String)
            _DateItem = value
            EstablecerPropiedad("DateItem", _DateItem)
        End Set
    End Property
    Public Property RetentionTypeID As Long
        Get
            Return _RetentionTypeID
        End Get
        Set(ByVal value As Long)
            _RetentionTypeID = value
            EstablecerPropiedad("RetentionTypeID", _RetentionTypeID)
        End Set
    End Property
    Public Property BeginDate As String
        Get
            Return _BeginDate
        End Get
        Set(ByVal value As String)
            _BeginDate = value
            EstablecerPropiedad("BeginDate", _BeginDate)
        End Set
    End Property
    Public Property EndDate As String
        Get
            Return _EndDate
        End Get
        Set(ByVal value As String)
            _EndDate = value
            EstablecerPropiedad("EndDate", _EndDate)
        End Set
    End Property
    Public Property RealBeginDate As String
        Get
            Return _RealBeginDate
        End Get
        Set(ByVal value As String)
            _RealBeginDate = value
            EstablecerPropiedad("RealBeginDate", _RealBeginDate)
        End Set
    End Property
    Public Property RealEndDate As String
        Get
            Return _RealEndDate
        End Get
        Set(ByVal value As String)
            _RealEndDate = value
            EstablecerPropiedad("RealEndDate", _RealEndDate)
        End Set
    End Property
    Public Property StatusID As Long
        Get
            Return _StatusID
        End Get
        Set(ByVal value As Long)
            _StatusID = value
            EstablecerPropiedad("StatusID", _StatusID)
        End Set
    End Property
    Public Property ContactEmployeeID As Long
        Get
            Return _ContactEmployeeID
        End Get
        Set(ByVal value As Long)
            _ContactEmployeeID = value
            EstablecerPropiedad("ContactEmployeeID", _ContactEmployeeID)
        End Set
    End Property
    Public Property AssistantEmployeeID As Long
        Get
            Return _AssistantEmployeeID
        End Get
        Set(ByVal value As Long)
            _AssistantEmployeeID = value
            EstablecerPropiedad("AssistantEmployeeID", _AssistantEmployeeID)
        End Set
    End Property
    Public Property WorkAreaID As Long
        Get
            Return _WorkAreaID
        End Get
        Set(ByVal value As Long)
            _WorkAreaID = value
            EstablecerPropiedad("WorkAreaID", _WorkAreaID)
        End Set
    End Property
    Public Property ColorMixDocumentID As Long
        Get
            Return _ColorMixDocumentID
        End Get
        Set(ByVal value As Long)
            _ColorMixDocumentID = value
            EstablecerPropiedad("ColorMixDocumentID", _ColorMixDocumentID)
        End Set
    End Property
    Public Property IsConsigned As Boolean
        Get
            Return _IsConsigned
        End Get
        Set(ByVal value As Boolean)
            _IsConsigned = value
            EstablecerPropiedad("IsConsigned", _IsConsigned)
        End Set
    End Property
    Public Property ExpirationDate As String
        Get
            Return _ExpirationDate
        End Get
        Set(ByVal value As String)
            _ExpirationDate = value
            EstablecerPropiedad("ExpirationDate", _ExpirationDate)
        End Set
    End Property
    Public Property RecoveringDate As String
        Get
            Return _RecoveringDate
        End Get
        Set(ByVal value As String)
            _RecoveringDate = value
            EstablecerPropiedad("RecoveringDate", _RecoveringDate)
        End Set
    End Property
    Public Property Comments As String
        Get
            Return _Comments
        End Get
        Set(ByVal value As String)
            _Comments = value
            EstablecerPropiedad("Comments", _Comments)
        End Set
    End Property
    Public Property DeductiblePerc As String
        Get
            Return _DeductiblePerc
        End Get
        Set(ByVal value As String)
            _DeductiblePerc = value
            EstablecerPropiedad("DeductiblePerc", _DeductiblePerc)
        End Set
    End Property
    Public Property IsBusinessOperation As Boolean
        Get
            Return _IsBusinessOperation
        End Get
        Set(ByVal value As Boolean)
            _IsBusinessOperation = value
            EstablecerPropiedad("IsBusinessOperation", _IsBusinessOperation)
        End Set
    End Property
    Public Property Refund As Double
        Get
            Return _Refund
        End Get
        Set(ByVal value As Double)
            _Refund = value
            EstablecerPropiedad("Refund", _Refund)
        End Set
    End Property
    Public Property CATEGORIA As String
        Get
            Return _CATEGORIA
        End Get
        Set(ByVal value As String)
            _CATEGORIA = value
            EstablecerPropiedad("CATEGORIA", _CATEGORIA)
        End Set
    End Property
    Public Property Promocion As Long
        Get
            Return _Promocion
        End Get
        Set(ByVal value As Long)
            _Promocion = value
            EstablecerPropiedad("Promocion", _Promocion)
        End Set
    End Property
    Public Property CurrencyID As Long
        Get
            Return _CurrencyID
        End Get
        Set(ByVal value As Long)
            _CurrencyID = value
            EstablecerPropiedad("CurrencyID", _CurrencyID)
        End Set
    End Property
    Public Property DepotID As Long
        Get
            Return _DepotID
        End Get
        Set(ByVal value As Long)
            _DepotID = value
            EstablecerPropiedad("DepotID", _DepotID)
        End Set
    End Property
    Public Property SerialNumberTo As String
        Get
            Return _SerialNumberTo
        End Get
        Set(ByVal value As String)
            _SerialNumberTo = value
            EstablecerPropiedad("SerialNumberTo", _SerialNumberTo)
        End Set
    End Property
    Public Property SerialNumber As String
        Get
            Return _SerialNumber
        End Get
        Set(ByVal value As String)
            _SerialNumber = value
            EstablecerPropiedad("SerialNumber", _SerialNumber)
        End Set
    End Property
    Public Property EmployeeContactID As Long
        Get
            Return _EmployeeContactID
        End Get
        Set(ByVal value As Long)
            _EmployeeContactID = value
            EstablecerPropiedad("EmployeeContactID", _EmployeeContactID)
        End Set
    End Property
    Public Property Lot As String
        Get
            Return _Lot
        End Get
        Set(ByVal value As String)
            _Lot = value
            EstablecerPropiedad("Lot", _Lot)
        End Set
    End Property
    Public Property QuotationData As String
        Get
            Return _QuotationData
        End Get
        Set(ByVal value As String)
            _QuotationData = value
            EstablecerPropiedad("QuotationData", _QuotationData)
        End Set
    End Property
    Public Property AltID As Long
        Get
            Return _AltID
        End Get
        Set(ByVal value As Long)
            _AltID = value
            EstablecerPropiedad("AltID", _AltID)
        End Set
    End Property
    Public Property SynchronizedOn As String
        Get
            Return _SynchronizedOn
        End Get
        Set(ByVal value As String)
            _SynchronizedOn = value
            EstablecerPropiedad("SynchronizedOn", _SynchronizedOn)
        End Set
    End Property
    Public Property EAN13Code As String
        Get
            Return _EAN13Code
        End Get
        Set(ByVal value As String)
            _EAN13Code = value
            EstablecerPropiedad("EAN13Code", _EAN13Code)
        End Set
    End Property
    Public Property QuantityInventory As Double
        Get
            Return _QuantityInventory
        End Get
        Set(ByVal value As Double)
            _QuantityInventory = value
            EstablecerPropiedad("QuantityInventory", _QuantityInventory)
        End Set
    End Property
    Public Property CorporateAmount As Double
        Get
            Return _CorporateAmount
        End Get
        Set(ByVal value As Double)
            _CorporateAmount = value
            EstablecerPropiedad("CorporateAmount", _CorporateAmount)
        End Set
    End Property
    Public Property ExtraCommission As Double
        Get
            Return _ExtraCommission
        End Get
        Set(ByVal value As Double)
            _ExtraCommission = value
            EstablecerPropiedad("ExtraCommission", _ExtraCommission)
        End Set
    End Property
    Public Property PayrollTypeID As Integer
        Get
            Return _PayrollTypeID
        End Get
        Set(ByVal value As Integer)
            _PayrollTypeID = value
            EstablecerPropiedad("PayrollTypeID", _PayrollTypeID)
        End Set
    End Property
    Public Property Exento As Double
        Get
            Return _Exento
        End Get
        Set(ByVal value As Double)
            _Exento = value
            EstablecerPropiedad("Exento", _Exento)
        End Set
    End Property
    Public Property Gravado As Double
        Get
            Return _Gravado
        End Get
        Set(ByVal value As Double)
            _Gravado = value
            EstablecerPropiedad("Gravado", _Gravado)
        End Set
    End Property
    Public Property Unit As String
        Get
            Return _Unit
        End Get
        Set(ByVal value As String)
            _Unit = value
            EstablecerPropiedad("Unit", _Unit)
        End Set
    End Property
    Public Property IEPSPerc As String
        Get
            Return _IEPSPerc
        End Get
        Set(ByVal value As String)
            _IEPSPerc = value
            EstablecerPropiedad("IEPSPerc", _IEPSPerc)
        End Set
    End Property
    Public Property FinancialEntityID As Long
        Get
            Return _FinancialEntityID
        End Get
        Set(ByVal value As Long)
            _FinancialEntityID = value
            EstablecerPropiedad("FinancialEntityID", _FinancialEntityID)
        End Set
    End Property
    Public Property Sector As Integer
        Get
            Return _Sector
        End Get
        Set(ByVal value As Integer)
            _Sector = value
            EstablecerPropiedad("Sector", _Sector)
        End Set
    End Property
    Public Property ProductImportID As Long
        Get
            Return _ProductImportID
        End Get
        Set(ByVal value As Long)
            _ProductImportID = value
            EstablecerPropiedad("ProductImportID", _ProductImportID)
        End Set
    End Property
    Public Property SourceDocumentID As Long
        Get
            Return _SourceDocumentID
        End Get
        Set(ByVal value As Long)
            ' Copiar fills this with the DocumentID of the line it copies from.
            _SourceDocumentID = value
            EstablecerPropiedad("SourceDocumentID", _SourceDocumentID)
        End Set
    End Property
    Public Property MatrixKey1 As String
        Get
            Return _MatrixKey1
        End Get
        Set(ByVal value As String)
            _MatrixKey1 = value
            EstablecerPropiedad("MatrixKey1", _MatrixKey1)
        End Set
    End Property
    Public Property MatrixKey2 As String
        Get
            Return _MatrixKey2
        End Get
        Set(ByVal value As String)
            _MatrixKey2 = value
            EstablecerPropiedad("MatrixKey2", _MatrixKey2)
        End Set
    End Property
    Public Property CantidadGarantia As Double
        Get
            Return _CantidadGarantia
        End Get
        Set(ByVal value As Double)
            _CantidadGarantia = value
            EstablecerPropiedad("CantidadGarantia", _CantidadGarantia)
        End Set
    End Property
    Public Property Addenda1 As String
        Get
            Return _Addenda1
        End Get
        Set(ByVal value As String)
            _Addenda1 = value
            EstablecerPropiedad("Addenda1", _Addenda1)
        End Set
    End Property
    Public Property Addenda2 As String
        Get
            Return _Addenda2
        End Get
        Set(ByVal value As String)
            _Addenda2 = value
            EstablecerPropiedad("Addenda2", _Addenda2)
        End Set
    End Property
    Public Property Addenda3 As String
        Get
            Return _Addenda3
        End Get
        Set(ByVal value As String)
            _Addenda3 = value
            EstablecerPropiedad("Addenda3", _Addenda3)
        End Set
    End Property
    Public Property Addenda4 As String
        Get
            Return _Addenda4
        End Get
        Set(ByVal value As String)
            _Addenda4 = value
            EstablecerPropiedad("Addenda4", _Addenda4)
        End Set
    End Property
    Public Property Addenda5 As String
        Get
            Return _Addenda5
        End Get
        Set(ByVal value As String)
            _Addenda5 = value
            EstablecerPropiedad("Addenda5", _Addenda5)
        End Set
    End Property
    Public Property Addenda6 As String
        Get
            Return _Addenda6
        End Get
        Set(ByVal value As String)
            _Addenda6 = value
            EstablecerPropiedad("Addenda6", _Addenda6)
        End Set
    End Property
    Public Property CuentaPredial As String
        Get
            Return _CuentaPredial
        End Get
        Set(ByVal value As String)
            _CuentaPredial = value
            EstablecerPropiedad("CuentaPredial", _CuentaPredial)
        End Set
    End Property
    Public Property NumSeries As String
        Get
            Return _NumSeries
        End Get
        Set(ByVal value As String)
            _NumSeries = value
            EstablecerPropiedad("NumSeries", _NumSeries)
        End Set
    End Property
    Public Property NumLotes As String
        Get
            Return _NumLotes
        End Get
        Set(ByVal value As String)
            _NumLotes = value
            EstablecerPropiedad("NumLotes", _NumLotes)
        End Set
    End Property
#End Region
#Region "Interface"
    ''' <summary>
    ''' Creates an empty line with key 0 for the docDocumentItem table; no related objects are
    ''' loaded.
    ''' </summary>
    Public Sub New()
        MyBase.New("docDocumentItem", "DocumentItemID", 0)
    End Sub
    ''' <summary>
    ''' Loads the row for the given key through the base constructor. It then builds the related
    ''' objects from the backing fields that the base left. Any ID still at 0 loads nothing.
    ''' </summary>
    Public Sub New(ByVal lDocumentItemID As Long)
        MyBase.New("docDocumentItem", "DocumentItemID", lDocumentItemID)
        Try
            ' The fields are read directly rather than through the setters, so Naciendo plays no
            ' part here. The tax type is built with New here, whereas the TaxTypeID setter uses
            ' ObtenerImpuestoID.
            If _ProductID > 0 Then
                Producto = New xeOrgProduct(_ProductID)
            End If
            If _TaxTypeID > 0 Then
                TipoImpuesto = New xeEngTaxType(_TaxTypeID)
            End If
            If _DocumentID > 0 Then
                Documento = xeDocDocument.DocumentoID(_DocumentID)
            End If
            ' May replace the loaded TaxTypeID, Total, TaxPerc and RetentionPerc with values
            ' derived from the document, the product and the current quantity and price.
            Recalcular()
        Catch ex As Exception
            ProcesarExcepcion(ex, "xeDocDocumentItem.New")
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the target document by ID and delegates to the overload that takes a document.
    ''' </summary>
    Public Function Copiar(lDocumentID As Long) As xeDocDocumentItem
        Try
            Return Copiar(xeDocDocument.DocumentoID(lDocumentID))
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "xeDocDocumentItem.Copiar")
        End Try
    End Function

    ''' <summary>
    ''' Returns a new, unsaved copy of this line attached to the given document.
    ''' </summary>
    Public Function Copiar(oDocument As xeDocDocument) As xeDocDocumentItem
        Try
            Dim oDocumentItem As New xeDocDocumentItem
            ' Clonar fills the new item from this one first, so the field overrides below are not
            ' overwritten.
            Clonar(oDocumentItem)
            ' Attaches the copy to the target document's lines before its keys and dates are
            ' adjusted.
            oDocument.AgregarPartida(oDocumentItem)
            ' SourceDocumentItemID has no property here, so it is written straight through
            ' EstablecerPropiedad. Together with SourceDocumentID, it links the copy back to this
            ' line and its document.
            oDocumentItem.EstablecerPropiedad("SourceDocumentItemID", DocumentItemID)
            oDocumentItem.SourceDocumentID = DocumentID
            ' Clearing the key also rebuilds FiltroBase for key 0 through the DocumentItemID
            ' setter.
            oDocumentItem.DocumentItemID = 0
            ' Date and DateItem restart at the moment of copying instead of keeping the source
            ' line's values.
            oDocumentItem.Date = Now
            oDocumentItem.DateItem = Now
            oDocumentItem.DeletedBy = 0
            ' Clears the deletion marks that Clonar may have copied from a deleted source line.
            oDocumentItem.DeletedOn = Nothing
            Return oDocumentItem
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "xeDocDocumentItem.Copiar")
        End Try
    End Function

    Public Sub GuardarPartida()
        Try
            ' Runs first, so the saved Total, TaxTypeID and percentages match the current
            ' quantity, price, document and product.
            Recalcular()
            Guardar(False)
        Catch ex As Exception
            ProcesarExcepcion(ex, "xeDocDocumentItem.GuardarPartida")
        End Try
    End Sub

    ''' <summary>
    ''' Order matters. The tax type is settled first so that TipoImpuesto is current. Then Total is
    ''' recomputed, and finally the percentages are rebuilt from that tax type's items.
    ''' </summary>
    Private Sub Recalcular()
        ' Names the step in progress; it is passed to ProcesarExcepcion so a failure reports where
        ' it happened.
        Dim sPaso As String = ""
        Try
            sPaso = "Al determinar impuesto"
            ' Overwrites any TaxTypeID set by hand whenever one of the sources yields a value.
            DeterminarTipoImpuesto()
            sPaso = "Al calcular total"
            Total = Quantity * UnitPrice
            sPaso = "Al validar impuesto"
            ' With no tax type, or a tax type without items, TaxPerc and RetentionPerc keep their
            ' previous values.
            If IsNothing(TipoImpuesto) Then
                Exit Sub
            End If
            If IsNothing(TipoImpuesto.Detalle) Then
                Exit Sub
            End If
            ' Reset before the loop, so running Recalcular again does not keep adding onto earlier
            ' results.
            TaxPerc = 0
            RetentionPerc = 0
            sPaso = "Al iniciar el ciclo de calculo de porcentaje de impuestos"
            ' Each item's Impuesto is read for its Retention flag. If an item has no Impuesto,
            ' reading the flag raises a null reference error, and sPaso reports this step.
            For Each oTaxItem As xeEngTaxTypeItem In TipoImpuesto.Detalle
                sPaso = "Al determinar si es translado o retencion"
                ' The item's Factor is added to RetentionPerc when its Impuesto is a retention;
                ' otherwise it is added to TaxPerc.
                If oTaxItem.Impuesto.Retention Then
                    RetentionPerc += oTaxItem.Factor
                Else
                    TaxPerc += oTaxItem.Factor
                End If
            Next
        Catch ex As Exception
            ProcesarExcepcion(ex, "xeDocDocumentItem.Recalcular", , sPaso)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses TaxTypeID by priority: the company's country, then the recipient's TaxTypeID value,
    ''' then the product's TaxTypeID, then the default tax type. A source counts only when it is
    ''' positive. A missing Documento, Empresa, Recipiente or Producto leaves its value at 0.
    ''' </summary>
    Private Sub DeterminarTipoImpuesto()
        Dim sPaso As String = ""
        Try
            Dim lPaisEmpresaID As Long = 0
            Dim lPaisRecipienteID As Long = 0
            Dim lPaisProductoID As Long = 0

            sPaso = "Leyendo documento"

            If Not IsNothing(Documento) Then
                If Not IsNothing(Documento.Empresa) Then
                    lPaisEmpresaID = Documento.Empresa.CountryID
                End If
                If Not IsNothing(Documento.Recipiente) Then
                    ' Read as a text value and converted with Val, so a blank or non-numeric entry
                    ' becomes 0 and the choice falls through to the product.
                    lPaisRecipienteID = Val(Documento.Recipiente.ObtenerValor("TaxTypeID"))
                End If
            End If

            sPaso = "Leyendo producto"

            If Not IsNothing(Producto) Then
                ' Despite the variable's name, this holds the product's TaxTypeID.
                lPaisProductoID = Producto.TaxTypeID
            End If

            sPaso = "Procesando datos"

            ' Any known company country other than 412 forces tax type 2, ignoring recipient and
            ' product. For example, country 412 with recipient value "5" gives 5. Country 0 with
            ' recipient 0 and product 3 gives 3.
            If lPaisEmpresaID <> 412 And lPaisEmpresaID > 0 Then
                TaxTypeID = 2
            Else
                If lPaisRecipienteID > 0 Then
                    TaxTypeID = lPaisRecipienteID
                Else
                    If lPaisProductoID > 0 Then
                        TaxTypeID = lPaisProductoID
                    Else
                        sPaso = "En impuesto predeterminado"
                        ' If every source is 0 and no default exists, TaxTypeID keeps its earlier
                        ' value.
                        If Not IsNothing(xeEngTaxType.ImpuestoPredeterminado) Then
                            TaxTypeID = xeEngTaxType.ImpuestoPredeterminado.TaxTypeID
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The last sPaso value set above tells which source was being read when the failure
            ' occurred.
            ProcesarExcepcion(ex, "xeDocDocumentItem.DeterminarTipoImpuesto", , sPaso)
        End Try
    End Sub

#End Region

End Class
