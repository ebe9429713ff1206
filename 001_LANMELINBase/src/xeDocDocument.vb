' Holds one document of the docDocument table: header values live in backing fields, the items
' live in Partidas, and the totals are derived from those items. Each property setter stores its
' value and passes the name and value to EstablecerPropiedad from xeObject; the DocumentID setter
' also rebuilds FiltroBase, and the BusinessEntityID and DocRecipientID setters rebuild Empresa
' and Recipiente. A shared Documentos list caches documents loaded by ID and documents being
' saved, so DocumentoID hands back one instance per ID. Loading reads the items through
' FiltroBase, and AgregarPartida and GuardarDocumento keep item DocumentIDs in step with the
' document before calling Recalcular. Apart from the parameterless constructor and the property
' accessors, each method catches its own errors and hands them to Excepciones.ProcesarExcepcion,
' so callers get that call's result instead of an exception.
Imports LANMELIN.Base.NucleoBaseDatos
Imports System.IO
Imports LANMELIN.Base.NucleoLANMELIN

''' <summary>
''' Clase para representar un documento
''' </summary>
Public Class xeDocDocument
  Inherits xeObject

#Region "Propiedades"
  'Shadow
  Private _DocumentID As Long
  ''' <summary>
  ''' Each backing field is returned unchanged by its getter. Only setters and a few methods write
  ''' it: Recalcular resets the totals here directly, and Copiar clears many of them through their
  ''' properties on the copy.
  ''' </summary>
  Private _AltID As Long
  Private _ModuleID As Integer
  Private _DocumentTypeID As Long
  Private _DocRecipientID As Long
  Private _OwnedBusinessEntityID As Long
  Private _BusinessEntityID As Long
  Private _ContactID As Long
  Private _DepotID As Long
  Private _DepotIDFrom As Long
  Private _DepotIDTo As Long
  Private _FinancialEntityID As Long
  Private _FolioPrefix As String
  Private _Folio As String
  ''' <summary>
  ''' Dates are kept as strings with no parsing or validation here, and Copiar sets several of them
  ''' to Nothing on a copy.
  ''' </summary>
  Private _DateDocument As String
  Private _DateDocDelivery As String
  Private _DateDelivery As String
  Private _Title As String
  Private _ProjectID As Long
  Private _CampaignID As Long
  Private _CostCenterID As Long
  Private _TenderID As Long
  Private _VehicleID As Long
  Private _SalesRepContactID As Long
  ''' <summary>
  ''' Recalcular reads this string as a fraction of SubTotal, not as a whole-number percentage, so
  ''' "0.1" means ten percent.
  ''' </summary>
  Private _DiscountGlobalPerc As String
  Private _DiscountKey As String
  Private _DiscountAcceptedBy As Long
  Private _LanguageID As Long
  Private _CurrencyID As Long
  Private _CommercialRate As String
  ''' <summary>
  ''' Rate is a Double while CommercialRate is a String, and no method in this class reads or
  ''' converts either one.
  ''' </summary>
  Private _Rate As Double
  ''' <summary>
  ''' SubTotal, Total, TotalTax, TotalRetention and TotalDiscount are overwritten by every call to
  ''' Recalcular, so a value set directly lasts only until the next AgregarPartida, GuardarDocumento
  ''' or load.
  ''' </summary>
  Private _SubTotal As Double
  Private _SubTotalWithDiscount As Double
  Private _Total As Double
  Private _TotalTax As Double
  Private _TotalRetention As Double
  Private _TotalDiscount As Double
  Private _TotalCost As Double
  ''' <summary>
  ''' Recalcular writes the amount-in-words text straight into this field, so its setter and
  ''' EstablecerPropiedad are skipped on recalculation.
  ''' </summary>
  Private _TotalLetter As String
  ''' <summary>
  ''' TotalPaid and Balance are not derived from Total anywhere in this class; they change only when
  ''' they are set.
  ''' </summary>
  Private _TotalPaid As Double
  Private _Balance As Double
  Private _StatusPaidID As Long
  Private _PrintedOn As String
  Private _PrintedBy As Long
  Private _ValidatedOn As String
  Private _ValidatedBy As Long
  Private _AuthorizedOn As String
  Private _AuthorizedBy As Long
  Private _Authorized2On As String
  Private _Authorized2By As Long
  Private _PaymentTermID As Long
  Private _DateLastPayment As String
  Private _GuideNumber As String
  Private _Legend As String
  Private _Comments As String
  Private _StatusDeliveryID As Integer
  Private _StatusExtraID As Integer
  Private _CancelledOn As String
  Private _CancelledBy As Long
  Private _CancellationReasonID As Integer
  Private _CancellationReason As String
  Private _CreatedOn As String
  Private _CreatedBy As Long
  Private _DeletedOn As String
  Private _DeletedBy As Long
  ''' <summary>
  ''' Copiar fills SourceDocumentID on a copy with the ID of the document it came from.
  ''' </summary>
  Private _SourceDocumentID As Long
  Private _DestinationDocumentID As Long
  Private _UserID As Long
  Private _CommissionBusinessEntityID As Long
  Private _DeliverToAddressID As Long
  Private _Globalized As Boolean
  Private _DescriptionJustifyOrigin As String
  Private _PersonEntityID As Long
  Private _InterestPerc As String
  Private _FinancialCoef As Integer
  Private _FinancialInterestPerc As String
  Private _FinancialInterestPeriod As Integer
  Private _FinancialInterestPeriodQuantity As Integer
  Private _LoanReference As String
  Private _PaymentConditionID As Long
  Private _DocumentPaymentAgendaID As Long
  Private _MustBeSynchronized As Boolean
  Private _DateFrom As String
  Private _DateTo As String
  Private _chkCustom1 As Boolean
  Private _IVASobreIEPS As Boolean
  Private _CustomCbo As String
  Private _Custom1 As String
  Private _Custom2 As String
  Private _Custom3 As String
  Private _Custom4 As String

#Region "Getters/Setters"
  ''' <summary>
  ''' Setting DocumentID also replaces FiltroBase, which the loading constructor uses to select the
  ''' document's items. Copiar depends on that too, because setting 0 on a copy points its filter at
  ''' DocumentID 0.
  ''' </summary>
  Public Property DocumentID As Long
    Get
      Return _DocumentID
    End Get
    Set(ByVal lDocumentID As Long)
      _DocumentID = lDocumentID
      EstablecerPropiedad("DocumentID", _DocumentID)
      ' FiltroBase becomes a single equality condition on DocumentID built from the new value. For
      ' example, 42 gives the condition DocumentID = 42 that ListaColumna receives later.
      FiltroBase = NucleoBaseDatos.GeneradorSQL.InCondicion("DocumentID", CStr(_DocumentID), "", "=")
    End Set
  End Property

  Public Property AltID As Long
    Get
      Return _AltID
    End Get
    Set(ByVal lAltID As Long)
      _AltID = lAltID
      EstablecerPropiedad("AltID", _AltID)
    End Set
  End Property

  Public Property ModuleID As Integer
    Get
      Return _ModuleID
    End Get
    Set(ByVal iModuleID As Integer)
      _ModuleID = iModuleID
      EstablecerPropiedad("ModuleID", _ModuleID)
    End Set
  End Property

  Public Property DocumentTypeID As Long
    Get
      Return _DocumentTypeID
    End Get
    Set(ByVal lDocumentTypeID As Long)
      _DocumentTypeID = lDocumentTypeID
      EstablecerPropiedad("DocumentTypeID", _DocumentTypeID)
    End Set
  End Property

  Public Property DocRecipientID As Long
    Get
      Return _DocRecipientID
    End Get
    Set(ByVal lDocRecipientID As Long)
      _DocRecipientID = lDocRecipientID
      EstablecerPropiedad("DocRecipientID", _DocRecipientID)
      ' Recipiente is rebuilt from the business entity ID held at this moment together with the
      ' new recipient ID. If BusinessEntityID is set later, its setter rebuilds Recipiente again,
      ' so either assignment order ends with both values.
      Recipiente = New xeRecipient(_BusinessEntityID, _DocRecipientID)
    End Set
  End Property

  Public Property OwnedBusinessEntityID As Long
    Get
      Return _OwnedBusinessEntityID
    End Get
    Set(ByVal lOwnedBusinessEntityID As Long)
      _OwnedBusinessEntityID = lOwnedBusinessEntityID
      EstablecerPropiedad("OwnedBusinessEntityID", _OwnedBusinessEntityID)
    End Set
  End Property

  Public Property BusinessEntityID As Long
    Get
      Return _BusinessEntityID
    End Get
    Set(ByVal lBusinessEntityID As Long)
      _BusinessEntityID = lBusinessEntityID
      EstablecerPropiedad("BusinessEntityID", _BusinessEntityID)
      ' A new business entity replaces Empresa, and Recipiente is rebuilt with the current
      ' _DocRecipientID, so the recipient always pairs with the latest entity.
      Empresa = New xeOrgBusinessEntity(_BusinessEntityID)
      Recipiente = New xeRecipient(_BusinessEntityID, _DocRecipientID)
    End Set
  End Property

  Public Property ContactID As Long
    Get
      Return _ContactID
    End Get
    Set(ByVal lContactID As Long)
      _ContactID = lContactID
      EstablecerPropiedad("ContactID", _ContactID)
    End Set
  End Property

  Public Property DepotID As Long
    Get
      Return _DepotID
    End Get
    Set(ByVal lDepotID As Long)
      _DepotID = lDepotID
      EstablecerPropiedad("DepotID", _DepotID)
    End Set
  End Property

  Public Property DepotIDFrom As Long
    Get
      Return _DepotIDFrom
    End Get
    Set(ByVal lDepotIDFrom As Long)
      _DepotIDFrom = lDepotIDFrom
      EstablecerPropiedad("DepotIDFrom", _DepotIDFrom)
    End Set
  End Property

  Public Property DepotIDTo As Long
    Get
      Return _DepotIDTo
    End Get
    Set(ByVal lDepotIDTo As Long)
      _DepotIDTo = lDepotIDTo
      EstablecerPropiedad("DepotIDTo", _DepotIDTo)
    End Set
  End Property

  Public Property FinancialEntityID As Long
    Get
      Return _FinancialEntityID
    End Get
    Set(ByVal lFinancialEntityID As Long)
      _FinancialEntityID = lFinancialEntityID
      EstablecerPropiedad("FinancialEntityID", _FinancialEntityID)
    End Set
  End Property

  Public Property FolioPrefix As String
    Get
      Return _FolioPrefix
    End Get
    Set(ByVal sFolioPrefix As String)
      _FolioPrefix = sFolioPrefix
      EstablecerPropiedad("FolioPrefix", _FolioPrefix)
    End Set
  End Property

  Public Property Folio As String
    Get
      Return _Folio
    End Get
    Set(ByVal sFolio As String)
      _Folio = sFolio
      EstablecerPropiedad("Folio", _Folio)
    End Set
  End Property

  Public Property DateDocument As String
    Get
      Return _DateDocument
    End Get
    Set(ByVal sDateDocument As String)
      _DateDocument = sDateDocument
      EstablecerPropiedad("DateDocument", _DateDocument)
    End Set
  End Property

  Public Property DateDocDelivery As String
    Get
      Return _DateDocDelivery
    End Get
    Set(ByVal sDateDocDelivery As String)
      _DateDocDelivery = sDateDocDelivery
      EstablecerPropiedad("DateDocDelivery", _DateDocDelivery)
    End Set
  End Property

  Public Property DateDelivery As String
    Get
      Return _DateDelivery
    End Get
    Set(ByVal sDateDelivery As String)
      _DateDelivery = sDateDelivery
      EstablecerPropiedad("DateDelivery", _DateDelivery)
    End Set
  End Property

  Public Property Title As String
    Get
      Return _Title
    End Get
    Set(ByVal sTitle As String)
      _Title = sTitle
      EstablecerPropiedad("Title", _Title)
    End Set
  End Property

  Public Property ProjectID As Long
    Get
      Return _ProjectID
    End Get
    Set(ByVal lProjectID As Long)
      _ProjectID = lProjectID
      EstablecerPropiedad("ProjectID", _ProjectID)
    End Set
  End Property

  Public Property CampaignID As Long
    Get
      Return _CampaignID
    End Get
    Set(ByVal lCampaignID As Long)
      _CampaignID = lCampaignID
      EstablecerPropiedad("CampaignID", _CampaignID)
    End Set
  End Property

  Public Property CostCenterID As Long
    Get
      Return _CostCenterID
    End Get
    Set(ByVal lCostCenterID As Long)
      _CostCenterID = lCostCenterID
      EstablecerPropiedad("CostCenterID", _CostCenterID)
    End Set
  End Property

  Public Property TenderID As Long
    Get
      Return _TenderID
    End Get
    Set(ByVal lTenderID As Long)
      _TenderID = lTenderID
      EstablecerPropiedad("TenderID", _TenderID)
    End Set
  End Property

  Public Property VehicleID As Long
    Get
      Return _VehicleID
    End Get
    Set(ByVal lVehicleID As Long)
      _VehicleID = lVehicleID
      EstablecerPropiedad("VehicleID", _VehicleID)
    End Set
  End Property

  Public Property SalesRepContactID As Long
    Get
      Return _SalesRepContactID
    End Get
    Set(ByVal ySalesRepContactID As Long)
      _SalesRepContactID = ySalesRepContactID
      EstablecerPropiedad("SalesRepContactID", _SalesRepContactID)
    End Set
  End Property

  ''' <summary>
  ''' Stored as text; NumeroValido turns it into a number only inside Recalcular.
  ''' </summary>
  Public Property DiscountGlobalPerc As String
    Get
      Return _DiscountGlobalPerc
    End Get
    Set(ByVal sDiscountGlobalPerc As String)
      _DiscountGlobalPerc = sDiscountGlobalPerc
      EstablecerPropiedad("DiscountGlobalPerc", _DiscountGlobalPerc)
    End Set
  End Property

  Public Property DiscountKey As String
    Get
      Return _DiscountKey
    End Get
    Set(ByVal sDiscountKey As String)
      _DiscountKey = sDiscountKey
      EstablecerPropiedad("DiscountKey", _DiscountKey)
    End Set
  End Property

  Public Property DiscountAcceptedBy As Long
    Get
      Return _DiscountAcceptedBy
    End Get
    Set(ByVal lDiscountAcceptedBy As Long)
      _DiscountAcceptedBy = lDiscountAcceptedBy
      EstablecerPropiedad("DiscountAcceptedBy", _DiscountAcceptedBy)
    End Set
  End Property

  Public Property LanguageID As Long
    Get
      Return _LanguageID
    End Get
    Set(ByVal lLanguageID As Long)
      _LanguageID = lLanguageID
      EstablecerPropiedad("LanguageID", _LanguageID)
    End Set
  End Property

  Public Property CurrencyID As Long
    Get
      Return _CurrencyID
    End Get
    Set(ByVal lCurrencyID As Long)
      _CurrencyID = lCurrencyID
      EstablecerPropiedad("CurrencyID", _CurrencyID)
    End Set
  End Property

  Public Property CommercialRate As String
    Get
      Return _CommercialRate
    End Get
    Set(ByVal sCommercialRate As String)
      _CommercialRate = sCommercialRate
      EstablecerPropiedad("CommercialRate", _CommercialRate)
    End Set
  End Property

  Public Property Rate As Double
    Get
      Return _Rate
    End Get
    Set(ByVal sRate As Double)
      _Rate = sRate
      EstablecerPropiedad("Rate", _Rate)
    End Set
  End Property

  ''' <summary>
  ''' Recalcular accumulates into SubTotal through this setter, so each item's addition goes through
  ''' EstablecerPropiedad.
  ''' </summary>
  Public Property SubTotal As Double
    Get
      Return _SubTotal
    End Get
    Set(ByVal dSubTotal As Double)
      _SubTotal = dSubTotal
      EstablecerPropiedad("SubTotal", _SubTotal)
    End Set
  End Property

  Public Property SubTotalWithDiscount As Double
    Get
      Return _SubTotalWithDiscount
    End Get
    Set(ByVal dSubTotalWithDiscount As Double)
      _SubTotalWithDiscount = dSubTotalWithDiscount
      EstablecerPropiedad("SubTotalWithDiscount", _SubTotalWithDiscount)
    End Set
  End Property

  ''' <summary>
  ''' Total is assigned once per Recalcular as SubTotal minus discounts and retentions plus tax.
  ''' </summary>
  Public Property Total As Double
    Get
      Return _Total
    End Get
    Set(ByVal dTotal As Double)
      _Total = dTotal
      EstablecerPropiedad("Total", _Total)
    End Set
  End Property

  Public Property TotalTax As Double
    Get
      Return _TotalTax
    End Get
    Set(ByVal dTotalTax As Double)
      _TotalTax = dTotalTax
      EstablecerPropiedad("TotalTax", _TotalTax)
    End Set
  End Property

  Public Property TotalRetention As Double
    Get
      Return _TotalRetention
    End Get
    Set(ByVal dTotalRetention As Double)
      _TotalRetention = dTotalRetention
      EstablecerPropiedad("TotalRetention", _TotalRetention)
    End Set
  End Property

  Public Property TotalDiscount As Double
    Get
      Return _TotalDiscount
    End Get
    Set(ByVal dTotalDiscount As Double)
      _TotalDiscount = dTotalDiscount
      EstablecerPropiedad("TotalDiscount", _TotalDiscount)
    End Set
  End Property

  Public Property TotalCost As Double
    Get
      Return _TotalCost
    End Get
    Set(ByVal dTotalCost As Double)
      _TotalCost = dTotalCost
      EstablecerPropiedad("TotalCost", _TotalCost)
    End Set
  End Property

  ''' <summary>
  ''' Only a direct assignment passes through this setter; Recalcular writes _TotalLetter without
  ''' it.
  ''' </summary>
  Public Property TotalLetter As String
    Get
      Return _TotalLetter
    End Get
    Set(ByVal sTotalLetter As String)
      _TotalLetter = sTotalLetter
      EstablecerPropiedad("TotalLetter", _TotalLetter)
    End Set
  End Property

  Public Property TotalPaid As Double
    Get
      Return _TotalPaid
    End Get
    Set(ByVal dTotalPaid As Double)
      _TotalPaid = dTotalPaid
      EstablecerPropiedad("TotalPaid", _TotalPaid)
    End Set
  End Property

  Public Property Balance As Double
    Get
      Return _Balance
    End Get
    Set(ByVal dBalance As Double)
      _Balance = dBalance
      EstablecerPropiedad("Balance", _Balance)
    End Set
  End Property

  Public Property StatusPaidID As Long
    Get
      Return _StatusPaidID
    End Get
    Set(ByVal lStatusPaidID As Long)
      _StatusPaidID = lStatusPaidID
      EstablecerPropiedad("StatusPaidID", _StatusPaidID)
    End Set
  End Property

  Public Property PrintedOn As String
    Get
      Return _PrintedOn
    End Get
    Set(ByVal sPrintedOn As String)
      _PrintedOn = sPrintedOn
      EstablecerPropiedad("PrintedOn", _PrintedOn)
    End Set
  End Property

  Public Property PrintedBy As Long
    Get
      Return _PrintedBy
    End Get
    Set(ByVal lPrintedBy As Long)
      _PrintedBy = lPrintedBy
      EstablecerPropiedad("PrintedBy", _PrintedBy)
    End Set
  End Property

  Public Property ValidatedOn As String
    Get
      Return _ValidatedOn
    End Get
    Set(ByVal sValidatedOn As String)
      _ValidatedOn = sValidatedOn
      EstablecerPropiedad("ValidatedOn", _ValidatedOn)
    End Set
  End Property

  Public Property ValidatedBy As Long
    Get
      Return _ValidatedBy
    End Get
    Set(ByVal lValidatedBy As Long)
      _ValidatedBy = lValidatedBy
      EstablecerPropiedad("ValidatedBy", _ValidatedBy)
    End Set
  End Property

  Public Property AuthorizedOn As String
    Get
      Return _AuthorizedOn
    End Get
    Set(ByVal sAuthorizedOn As String)
      _AuthorizedOn = sAuthorizedOn
      EstablecerPropiedad("AuthorizedOn", _AuthorizedOn)
    End Set
  End Property

  Public Property AuthorizedBy As Long
    Get
      Return _AuthorizedBy
    End Get
    Set(ByVal lAuthorizedBy As Long)
      _AuthorizedBy = lAuthorizedBy
      EstablecerPropiedad("AuthorizedBy", _AuthorizedBy)
    End Set
  End Property

  Public Property Authorized2On As String
    Get
      Return _Authorized2On
    End Get
    Set(ByVal sAuthorized2On As String)
      _Authorized2On = sAuthorized2On
      EstablecerPropiedad("Authorized2On", _Authorized2On)
    End Set
  End Property

  Public Property Authorized2By As Long
    Get
      Return _Authorized2By
    End Get
    Set(ByVal lAuthorized2By As Long)
      _Authorized2By = lAuthorized2By
      EstablecerPropiedad("Authorized2By", _Authorized2By)
    End Set
  End Property

  Public Property PaymentTermID As Long
    Get
      Return _PaymentTermID
    End Get
    Set(ByVal lPaymentTermID As Long)
      _PaymentTermID = lPaymentTermID
      EstablecerPropiedad("PaymentTermID", _PaymentTermID)
    End Set
  End Property

  Public Property DateLastPayment As String
    Get
      Return _DateLastPayment
    End Get
    Set(ByVal sDateLastPayment As String)
      _DateLastPayment = sDateLastPayment
      EstablecerPropiedad("DateLastPayment", _DateLastPayment)
    End Set
  End Property

  Public Property GuideNumber As String
    Get
      Return _GuideNumber
    End Get
    Set(ByVal sGuideNumber As String)
      _GuideNumber = sGuideNumber
      EstablecerPropiedad("GuideNumber", _GuideNumber)
    End Set
  End Property

  Public Property Legend As String
    Get
      Return _Legend
    End Get
    Set(ByVal sLegend As String)
      _Legend = sLegend
      EstablecerPropiedad("Legend", _Legend)
    End Set
  End Property

  Public Property Comments As String
    Get
      Return _Comments
    End Get
    Set(ByVal sComments As String)
      _Comments = sComments
      EstablecerPropiedad("Comments", _Comments)
    End Set
  End Property

  Public Property StatusDeliveryID As Integer
    Get
      Return _StatusDeliveryID
    End Get
    Set(ByVal iStatusDeliveryID As Integer)
      _StatusDeliveryID = iStatusDeliveryID
      EstablecerPropiedad("StatusDeliveryID", _StatusDeliveryID)
    End Set
  End Property

  Public Property StatusExtraID As Integer
    Get
      Return _StatusExtraID
    End Get
    Set(ByVal iStatusExtraID As Integer)
      _StatusExtraID = iStatusExtraID
      EstablecerPropiedad("StatusExtraID", _StatusExtraID)
    End Set
  End Property

  Public Property CancelledOn As String
    Get
      Return _CancelledOn
    End Get
    Set(ByVal sCancelledOn As String)
      _CancelledOn = sCancelledOn
      EstablecerPropiedad("CancelledOn", _CancelledOn)
    End Set
  End Property

  Public Property CancelledBy As Long
    Get
      Return _CancelledBy
    End Get
    Set(ByVal lCancelledBy As Long)
      _CancelledBy = lCancelledBy
      EstablecerPropiedad("CancelledBy", _CancelledBy)
    End Set
  End Property

  Public Property CancellationReasonID As Integer
    Get
      Return _CancellationReasonID
    End Get
    Set(ByVal iCancellationReasonID As Integer)
      _CancellationReasonID = iCancellationReasonID
      EstablecerPropiedad("CancellationReasonID", _CancellationReasonID)
    End Set
  End Property

  Public Property CancellationReason As String
    Get
      Return _CancellationReason
    End Get
    Set(ByVal sCancellationReason As String)
      _CancellationReason = sCancellationReason
      EstablecerPropiedad("CancellationReason", _CancellationReason)
    End Set
  End Property

  Public Property CreatedOn As String
    Get
      Return _CreatedOn
    End Get
    Set(ByVal sCreatedOn As String)
      _CreatedOn = sCreatedOn
      EstablecerPropiedad("CreatedOn", _CreatedOn)
    End Set
  End Property

  Public Property CreatedBy As Long
    Get
      Return _CreatedBy
    End Get
    Set(ByVal lCreatedBy As Long)
      _CreatedBy = lCreatedBy
      EstablecerPropiedad("CreatedBy", _CreatedBy)
    End Set
  End Property

  Public Property DeletedOn As String
    Get
      Return _DeletedOn
    End Get
    Set(ByVal sDeletedOn As String)
      _DeletedOn = sDeletedOn
      EstablecerPropiedad("DeletedOn", _DeletedOn)
    End Set
  End Property

  Public Property DeletedBy As Long
    Get
      Return _DeletedBy
    End Get
    Set(ByVal lDeletedBy As Long)
      _DeletedBy = lDeletedBy
      EstablecerPropiedad("DeletedBy", _DeletedBy)
    End Set
  End Property

  ''' <summary>
  ''' Besides a direct assignment, Copiar is the only place in this class that sets it.
  ''' </summary>
  Public Property SourceDocumentID As Long
    Get
      Return _SourceDocumentID
    End Get
    Set(ByVal lSourceDocumentID As Long)
      _SourceDocumentID = lSourceDocumentID
      EstablecerPropiedad("SourceDocumentID", _SourceDocumentID)
    End Set
  End Property

  Public Property DestinationDocumentID As Long
    Get
      Return _DestinationDocumentID
    End Get
    Set(ByVal lDestinationDocumentID As Long)
      _DestinationDocumentID = lDestinationDocumentID
      EstablecerPropiedad("DestinationDocumentID", _DestinationDocumentID)
    End Set
  End Property

  Public Property UserID As Long
    Get
      Return _UserID
    End Get
    Set(ByVal lUserID As Long)
      _UserID = lUserID
      EstablecerPropiedad("UserID", _UserID)
    End Set
  End Property

  Public Property CommissionBusinessEntityID As Long
    Get
      Return _CommissionBusinessEntityID
    End Get
    Set(ByVal lCommissionBusinessEntityID As Long)
      _CommissionBusinessEntityID = lCommissionBusinessEntityID
      EstablecerPropiedad("CommissionBusinessEntityID", _CommissionBusinessEntityID)
    End Set
  End Property

  Public Property DeliverToAddressID As Long
    Get
      Return _DeliverToAddressID
    End Get
    Set(ByVal lDeliverToAddressID As Long)
      _DeliverToAddressID = lDeliverToAddressID
      EstablecerPropiedad("DeliverToAddressID", _DeliverToAddressID)
    End Set
  End Property

  Public Property Globalized As Boolean
    Get
      Return _Globalized
    End Get
    Set(ByVal bGlobalized As Boolean)
      _Globalized = bGlobalized
      EstablecerPropiedad("Globalized", _Globalized)
    End Set
  End Property

  Public Property DescriptionJustifyOrigin As String
    Get
      Return _DescriptionJustifyOrigin
    End Get
    Set(ByVal sDescriptionJustifyOrigin As String)
      _DescriptionJustifyOrigin = sDescriptionJustifyOrigin
      EstablecerPropiedad("DescriptionJustifyOrigin", _DescriptionJustifyOrigin)
    End Set
  End Property

  Public Property PersonEntityID As Long
    Get
      Return _PersonEntityID
    End Get
    Set(ByVal lPersonEntityID As Long)
      _PersonEntityID = lPersonEntityID
      EstablecerPropiedad("PersonEntityID", _PersonEntityID)
    End Set
  End Property

  Public Property InterestPerc As String
    Get
      Return _InterestPerc
    End Get
    Set(ByVal sInterestPerc As String)
      _InterestPerc = sInterestPerc
      EstablecerPropiedad("InterestPerc", _InterestPerc)
    End Set
  End Property

  Public Property FinancialCoef As Integer
    Get
      Return _FinancialCoef
    End Get
    Set(ByVal iFinancialCoef As Integer)
      _FinancialCoef = iFinancialCoef
      EstablecerPropiedad("FinancialCoef", _FinancialCoef)
    End Set
  End Property

  Public Property FinancialInterestPerc As String
    Get
      Return _FinancialInterestPerc
    End Get
    Set(ByVal sFinancialInterestPerc As String)
      _FinancialInterestPerc = sFinancialInterestPerc
      EstablecerPropiedad("FinancialInterestPerc", _FinancialInterestPerc)
    End Set
  End Property

  Public Property FinancialInterestPeriod As Integer
    Get
      Return _FinancialInterestPeriod
    End Get
    Set(ByVal iFinancialInterestPeriod As Integer)
      _FinancialInterestPeriod = iFinancialInterestPeriod
      EstablecerPropiedad("FinancialInterestPeriod", _FinancialInterestPeriod)
    End Set
  End Property

  Public Property FinancialInterestPeriodQuantity As Integer
    Get
      Return _FinancialInterestPeriodQuantity
    End Get
    Set(ByVal iFinancialInterestPeriodQuantity As Integer)
      _FinancialInterestPeriodQuantity = iFinancialInterestPeriodQuantity
      EstablecerPropiedad("FinancialInterestPeriodQuantity", _FinancialInterestPeriodQuantity)
    End Set
  End Property

  Public Property LoanReference As String
    Get
      Return _LoanReference
    End Get
    Set(ByVal sLoanReference As String)
      _LoanReference = sLoanReference
      EstablecerPropiedad("LoanReference", _LoanReference)
    End Set
  End Property

  Public Property PaymentConditionID As Long
    Get
      Return _PaymentConditionID
    End Get
    Set(ByVal lPaymentConditionID As Long)
      _PaymentConditionID = lPaymentConditionID
      EstablecerPropiedad("PaymentConditionID", _PaymentConditionID)
    End Set
  End Property

  Public Property DocumentPaymentAgendaID As Long
    Get
      Return _DocumentPaymentAgendaID
    End Get
    Set(ByVal lDocumentPaymentAgendaID As Long)
      _DocumentPaymentAgendaID = lDocumentPaymentAgendaID
      EstablecerPropiedad("DocumentPaymentAgendaID", _DocumentPaymentAgendaID)
    End Set
  End Property

  Public Property MustBeSynchronized As Boolean
    Get
      Return _MustBeSynchronized
    End Get
    Set(ByVal bMustBeSynchronized As Boolean)
      _MustBeSynchronized = bMustBeSynchronized
      EstablecerPropiedad("MustBeSynchronized", _MustBeSynchronized)
    End Set
  End Property

  Public Property DateFrom As String
    Get
      Return _DateFrom
    End Get
    Set(ByVal sDateFrom As String)
      _DateFrom = sDateFrom
      EstablecerPropiedad("DateFrom", _DateFrom)
    End Set
  End Property

  Public Property DateTo As String
    Get
      Return _DateTo
    End Get
    Set(ByVal sDateTo As String)
      _DateTo = sDateTo
      EstablecerPropiedad("DateTo", _DateTo)
    End Set
  End Property

  Public Property chkCustom1 As Boolean
    Get
      Return _chkCustom1
    End Get
    Set(ByVal bchkCustom1 As Boolean)
      _chkCustom1 = bchkCustom1
      EstablecerPropiedad("chkCustom1", _chkCustom1)
    End Set
  End Property

  Public Property IVASobreIEPS As Boolean
    Get
      Return _IVASobreIEPS
    End Get
    Set(ByVal bIVASobreIEPS As Boolean)
      _IVASobreIEPS = bIVASobreIEPS
      EstablecerPropiedad("IVASobreIEPS", _IVASobreIEPS)
    End Set
  End Property

  Public Property CustomCbo As String
    Get
      Return _CustomCbo
    End Get
    Set(ByVal sCustomCbo As String)
      _CustomCbo = sCustomCbo
      EstablecerPropiedad("CustomCbo", _CustomCbo)
    End Set
  End Property

  Public Property Custom1 As String
    Get
      Return _Custom1
    End Get
    Set(ByVal sCustom1 As String)
      _Custom1 = sCustom1
      EstablecerPropiedad("Custom1", _Custom1)
    End Set
  End Property

  Public Property Custom2 As String
    Get
      Return _Custom2
    End Get
    Set(ByVal sCustom2 As String)
      _Custom2 = sCustom2
      EstablecerPropiedad("Custom2", _Custom2)
    End Set
  End Property

  Public Property Custom3 As String
    Get
      Return _Custom3
    End Get
    Set(ByVal sCustom3 As String)
      _Custom3 = sCustom3
      EstablecerPropiedad("Custom3", _Custom3)
    End Set
  End Property

  Public Property Custom4 As String
    Get
      Return _Custom4
    End Get
    Set(ByVal sCustom4 As String)
      _Custom4 = sCustom4
      EstablecerPropiedad("Custom4", _Custom4)
    End Set
  End Property
#End Region

  ''' <summary> 
  ''' Variable para almacenar las partidas del documento
  ''' </summary>
  Public Partidas As List(Of xeDocDocumentItem)

  ''' <summary> 
  ''' Variable para almacenar el recipiente del documento
  ''' </summary>
  Public Recipiente As xeRecipient

  ''' <summary> 
  ''' Variable para almacenar la empresa del documento
  ''' </summary>
  Public Empresa As xeOrgBusinessEntity

  ''' <summary> 
  ''' Variable para almacenar el módulo del documento
  ''' </summary>
  Public Modulo As New xeEngModule()
#End Region

#Region "Propiedades Extras"
  ''' <summary>
  ''' Shared cache of document instances. The loading constructor adds each document,
  ''' GuardarDocumento adds unsaved ones, and both remove an entry on failure. DocumentoID searches
  ''' the list in order and returns the first match.
  ''' </summary>
  Public Shared Documentos As List(Of xeDocDocument)

#End Region

#Region "Métodos"
  ''' <summary>
  ''' Procedimiento Constructor 
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    ' The base receives the table name, the key column and ID 0, so this instance is not read from
    ' the database, and it is not added to Documentos until GuardarDocumento runs.
    MyBase.New("docDocument", "DocumentID", 0)
    ' Partidas starts empty, so a Recalcular before any item is added sets every total to 0.
    Partidas = New List(Of xeDocDocumentItem)
    ' Recipiente and Empresa are built from whatever BusinessEntityID and DocRecipientID hold
    ' after the base constructor, and the setters rebuild them when these IDs change later.
    Recipiente = New xeRecipient(BusinessEntityID, DocRecipientID)
    Empresa = New xeOrgBusinessEntity(BusinessEntityID)
    ' Replaces the Modulo created by the field initializer with one built from the current
    ' _ModuleID. Nothing else in this class refreshes Modulo when ModuleID changes.
    Modulo = New xeEngModule(_ModuleID)
  End Sub

  ''' <summary>
  ''' Procedimiento Constructor con el Documento
  ''' </summary>
  ''' <param name="lDocumentID">Identificador del documento</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal lDocumentID As Long)
    ' The base receives the table name, the key column and the requested ID, and the rest of this
    ' constructor relies on the values and FiltroBase it leaves behind.
    MyBase.New("docDocument", "DocumentID", lDocumentID)
    ' The document is added to Documentos before its items load, so a lookup by the same ID during
    ' loading finds this instance rather than starting a second load.
    Try
      'Guardar en la colección de documentos
      If IsNothing(Documentos) Then Documentos = New List(Of xeDocDocument)
      ' If a later step fails, the catch removes this entry again. The caller still gets the
      ' constructed object, only without a cache entry.
      Documentos.Add(Me)
      Partidas = New List(Of xeDocDocumentItem)
      ' Empresa and Recipiente are built from the IDs present after the base constructor.
      Recipiente = New xeRecipient(BusinessEntityID, DocRecipientID)
      Empresa = New xeOrgBusinessEntity(BusinessEntityID)
      Modulo = New xeEngModule(_ModuleID)
      'Cargar partidad
      Dim xtPartidas As NucleoBaseDatos.TablaBase = NucleoBaseDatos.TablaBase.s("docDocumentItem")
      ' ListaColumna receives FiltroBase as its only condition and returns the DocumentItemID
      ' values of the matching rows. Each value goes through Val and CLng, so a non-numeric value
      ' loads item 0.
      For Each sPartidaID As String In xtPartidas.ListaColumna(New String() {FiltroBase}, "DocumentItemID", "OR")
        Dim xtPartida As New xeDocDocumentItem(CLng(Val(sPartidaID)))
        ' False means no save, so loading writes nothing. Each call also runs Recalcular, making
        ' the work grow with the number of items.
        AgregarPartida(xtPartida, False)
      Next
      ' A final recalculation, so the totals come from the loaded items and not from the stored
      ' row; a document with no items ends with every total at 0.
      Recalcular()
    Catch ex As Exception
      ' Undoes the cache entry added above, so DocumentoID will try a fresh load next time.
      Documentos.Remove(Me)
      Excepciones.ProcesarExcepcion(ex, "xeDocDocument.New", False, Nothing, False)
    End Try
  End Sub

  ''' <summary>
  ''' Función para obtener duplicado de un documento
  ''' </summary>
  ''' <param name="bCopiarPartidas">Indica si se copiarán las partidas o no</param>
  ''' <returns>Devuelve la copia en un objeto xeDocDocument</returns>
  ''' <remarks></remarks>
  Public Function Copiar(Optional ByVal bCopiarPartidas As Boolean = False) As xeDocDocument
    ' Any failure while building the copy returns the ProcesarExcepcion result instead of a
    ' document.
    Try
      ' The copy uses the parameterless constructor, so it starts with no items and no database
      ' row, and it is not in Documentos.
      Dim xdDocumentoCopia As New xeDocDocument
      ' Clonar, from the base class, fills the copy before the adjustments below overwrite part of
      ' it.
      Clonar(xdDocumentoCopia)
      ' Resetting DocumentID to 0 also points the copy's FiltroBase at DocumentID 0 and makes
      ' GuardarDocumento treat the copy as new.
      xdDocumentoCopia.DocumentID = 0
      'Ajustar datos
      xdDocumentoCopia.DateDelivery = Nothing
      xdDocumentoCopia.DateDocDelivery = Nothing
      ' Nothing becomes 0 in a Long property, so the user IDs are cleared to 0 while the date
      ' strings become Nothing.
      xdDocumentoCopia.PrintedBy = Nothing
      xdDocumentoCopia.PrintedOn = Nothing
      xdDocumentoCopia.ValidatedOn = Nothing
      xdDocumentoCopia.ValidatedBy = Nothing
      xdDocumentoCopia.AuthorizedOn = Nothing
      xdDocumentoCopia.AuthorizedBy = Nothing
      xdDocumentoCopia.Authorized2On = Nothing
      xdDocumentoCopia.Authorized2By = Nothing
      xdDocumentoCopia.CancelledOn = Nothing
      xdDocumentoCopia.CancelledBy = Nothing
      xdDocumentoCopia.CancellationReason = Nothing
      ' Nothing assigned to an Integer gives 0.
      xdDocumentoCopia.CancellationReasonID = Nothing
      ' Nothing assigned to a Double gives 0. These totals are rebuilt by Recalcular on the copy's
      ' next AgregarPartida or GuardarDocumento. Balance, SubTotalWithDiscount, TotalPaid's
      ' neighbours StatusPaidID and DateLastPayment, and the folio keep whatever Clonar copied.
      xdDocumentoCopia.SubTotal = Nothing
      xdDocumentoCopia.TotalTax = Nothing
      xdDocumentoCopia.Total = Nothing
      xdDocumentoCopia.TotalCost = Nothing
      xdDocumentoCopia.TotalDiscount = Nothing
      xdDocumentoCopia.TotalPaid = Nothing
      xdDocumentoCopia.TotalRetention = Nothing
      xdDocumentoCopia.TotalLetter = Nothing
      ' SourceDocumentID records the document the copy came from. Setting it last means Clonar's
      ' value does not survive.
      xdDocumentoCopia.SourceDocumentID = DocumentID
      'Verificar que se copie las partidas
      If bCopiarPartidas Then
        ' Only the items already in Partidas are copied. With bCopiarPartidas False the copy keeps
        ' no items and its totals stay at 0.
        For Each xdiPartida As xeDocDocumentItem In Partidas
          ' Each item copy is attached to the copy itself, whose DocumentID is 0 until it is
          ' saved; nothing is written and the source's items stay as they are.
          xdiPartida.Copiar(xdDocumentoCopia)
        Next
      End If
      'Regresar el documento copiado
      Return xdDocumentoCopia

    Catch ex As Exception
      ' The function returns whatever ProcesarExcepcion gives back, so a caller cannot rely on
      ' getting a document.
      Return Excepciones.ProcesarExcepcion(ex, "xeDocDocument.Copiar", False, Nothing, False)
    End Try
  End Function

  ''' <summary>
  ''' Función para agregar la partida al documento
  ''' </summary>
  ''' <param name="xdiDocumentItem">Item a agregar</param>
  ''' <param name="bGuardar">Indica si se debe guardar o no</param>
  ''' <remarks></remarks>
  Public Sub AgregarPartida(ByVal xdiDocumentItem As xeDocDocumentItem, Optional ByVal bGuardar As Boolean = False)
    ' Any failure, including a failed save, ends here; the item may already be in Partidas when
    ' that happens.
    Try
      'Verificar el documento
      If xdiDocumentItem.DocumentID <> DocumentID Then
        ' The item takes the document's current ID, which is 0 for an unsaved document.
        ' GuardarDocumento later overwrites it with the ID it gets.
        xdiDocumentItem.DocumentID = DocumentID
      End If
      'Agregar Partida
      Partidas.Add(xdiDocumentItem)
      ' Recalculates straight after the Add, so the totals include the new item even when bGuardar
      ' is False.
      Recalcular()
      'Guardar
      If bGuardar Then
        ' The document is saved first, so an unsaved document gets its ID and GuardarDocumento
        ' sets it on the items before the item is stored.
        GuardarDocumento()
        ' The item is saved only after the document, so it is written with the document's real ID.
        xdiDocumentItem.Guardar(False)
      End If
      ' A second recalculation after the save. With bGuardar False it gives the same figures as
      ' the first one.
      Recalcular()
    Catch ex As Exception
      Excepciones.ProcesarExcepcion(ex, "xeDocDocument.AgregarPartida", False, Nothing, False)
    End Try
  End Sub

  ''' <summary>
  ''' Función para enviar el CFDi vía mail
  ''' </summary>
  ''' <param name="lUserID">ID del usuario</param>
  ''' <remarks></remarks>
  Public Sub EnviarCFDi(ByVal lUserID As Long)
    ' Any failure, such as missing mail configuration, ends in ProcesarExcepcion and no dialog
    ' opens.
    Try
      'Crear mensaje
      Dim xeConfiguracionMail As xeEngUserMailConfig = xeEngUserMailConfig.ConfiguracionMailUserID(lUserID)
      Dim rtCorreoMensaje As New rtCorreo(xeConfiguracionMail)
      'Crear mensaje
      Dim sRutaDoctosCFD As String = New xeOrgBusinessEntityCFD(OwnedBusinessEntityID).CFDDocumentsPath
      With rtCorreoMensaje
        ' Subject is the document type name, " No. " and the folio; FolioPrefix is not included.
        .Asunto = DocumentoTipoNombre() & " No. " & Folio
        ' The recipient address is the e-mail of Empresa, the entity built from BusinessEntityID.
        .Destinatarios = Empresa.InformacionEmpresa.BusinessEntityEmail
        'Agregar archivos
        .ListaAdjuntos.Add(Path.Combine(sRutaDoctosCFD, NombreArchivoCFD() & ".pdf"))
        .ListaAdjuntos.Add(Path.Combine(sRutaDoctosCFD, NombreArchivoCFD() & ".xml"))
      End With
      'Enviar mensaje
      Dim vnaMensaje As New vnaCorreo : vnaMensaje.Correo = rtCorreoMensaje
      ' The message is shown in a modal vnaCorreo dialog, and sending is left to that dialog.
      vnaMensaje.ShowDialog()
    Catch ex As Exception
      Excepciones.ProcesarExcepcion(ex, "xeDocDocument.EnviarCFDi", False, Nothing, False)
    End Try
  End Sub

  ''' <summary>
  ''' Función para retornar el nombre del tipo de documento
  ''' </summary>
  ''' <returns>Nombre del documento</returns>
  ''' <remarks></remarks>
  Public Function DocumentoTipoNombre() As String
    ' On failure the result of ProcesarExcepcion is returned in place of a name.
    Try
      'Obtener tabla
      Dim xtDocuments As NucleoBaseDatos.TablaBase = NucleoBaseDatos.TablaBase.s("vwcboDocumentType")
      'Regresar valor
      Return xtDocuments.Buscar(New String() {NucleoBaseDatos.GeneradorSQL.InCondicion("ID", CStr(DocumentTypeID), "", "=")}, "Value", "OR")
    Catch ex As Exception
      Return Excepciones.ProcesarExcepcion(ex, "xeDocDocument.DocumentoTipoNombre", False, Nothing, False)
    End Try
  End Function

  ''' <summary>
  ''' Función para obtener el nombre del archivo CFD del documento
  ''' </summary>
  ''' <returns>Nombre del archivo sin extensión</returns>
  ''' <remarks></remarks>
  Public Function NombreArchivoCFD() As Object
    ' A failed entity lookup or RFC call returns the ProcesarExcepcion result instead of a name.
    Try
      'Obtener emisor y receptor
      Dim xoEmisor As xeOrgBusinessEntity = xeOrgBusinessEntity.EmpresaID(OwnedBusinessEntityID)
      ' EmpresaID is used here, while EnviarCFDi reads Empresa.
      Dim xoReceptor As xeOrgBusinessEntity = xeOrgBusinessEntity.EmpresaID(BusinessEntityID)
      'Regresar nombre
      Return String.Format("{0}_{1}_CFDi-{2}{3}_{4}", xoEmisor.RFC(), UCase(DocumentoTipoNombre()), FolioPrefix, Folio, xoReceptor.RFC())
    Catch ex As Exception
      Return Excepciones.ProcesarExcepcion(ex, "xeDocDocument.NombreArchivoCFD", False, Nothing, False)
    End Try
  End Function

  ''' <summary>
  ''' Función para guardar el documento
  ''' </summary>
  ''' <remarks></remarks>
  Public Function GuardarDocumento() As Object
    ' Returns DocumentID on success, or the ProcesarExcepcion result on failure.
    Try
      'Revisar que tenga el identificador asignado
      If DocumentID = 0 Then
        ' Creates the shared list on first use.
        If IsNothing(Documentos) Then Documentos = New List(Of xeDocDocument)
        ' An unsaved document joins the shared list before Guardar assigns its ID, so after the
        ' save DocumentoID can find it under the new ID. A retry does not add it twice.
        If Not Documentos.Contains(Me) Then Documentos.Add(Me)
      End If
      'Recalcular partidas
      Recalcular()
      'Guardar 
      Guardar(False)
      'Asignar el documento a las partidas
      For Each xdiPartida As xeDocDocumentItem In Partidas
        ' Items only receive the ID here and are not saved; AgregarPartida with bGuardar True
        ' saves them one by one.
        xdiPartida.DocumentID = Me.DocumentID
      Next
      ' For a document that was new this is the ID it just received.
      Return DocumentID
    Catch ex As Exception
      ' A document that got no ID leaves the shared list, as a failed load does.
      If DocumentID = 0 AndAlso Documentos IsNot Nothing Then Documentos.Remove(Me)
      ' The ProcesarExcepcion result takes the place of the ID.
      Return Excepciones.ProcesarExcepcion(ex, "xeDocDocument.GuardarDocumento", False, Nothing, False)
    End Try
  End Function

  ''' <summary>
  ''' Función para calcular los importes del documento
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub Recalcular()
    ' An error partway through leaves the totals partly accumulated, and ProcesarExcepcion
    ' receives it.
    Try
      'Iniciar totales 
      _SubTotal = 0 : _TotalTax = 0 : _TotalRetention = 0 : _TotalDiscount = 0 : _Total = 0
      'Hacer cálculo
      For Each xdiPartida As xeDocDocumentItem In Partidas
        ' SubTotal is the plain sum of item Totals; for items of 500 and 300 it is 800.
        SubTotal += xdiPartida.Total
        ' Rates are fractions applied to each item's Total, so TaxPerc "0.16" on an item of 500
        ' adds 80. NumeroValido reads them with "." as the decimal separator, and an empty or
        ' non-numeric rate counts as 0.
        TotalTax += xdiPartida.Total * NumeroValido(xdiPartida.TaxPerc)
        ' Retention and discount rates also apply to the item Total. For example, a RetentionPerc
        ' of "0.1" on 500 adds 50.
        TotalRetention += xdiPartida.Total * NumeroValido(xdiPartida.RetentionPerc)
        TotalDiscount += xdiPartida.Total * NumeroValido(xdiPartida.DiscountPerc)
      Next
      ' The global discount, SubTotal times DiscountGlobalPerc read as a fraction, is added to
      ' the items' own discounts, and the sum is what enters Total. For example, SubTotal 1000
      ' with DiscountGlobalPerc "0.1" and no item discounts gives 100. An empty
      ' DiscountGlobalPerc adds nothing.
      TotalDiscount += SubTotal * NumeroValido(DiscountGlobalPerc)
      ' Worked through: items of 500 and 300, both with tax "0.16" and 500 with retention "0.1",
      ' give SubTotal 800, TotalTax 128, TotalRetention 50 and Total 800 - (0 + 50) + 128 = 878.
      ' With no items every term is 0 and Total is 0.
      Total = SubTotal - (TotalDiscount + TotalRetention) + TotalTax
      'Generar Letras
      Dim fciFunciones As New NucleoLANMELIN.FuncionesLANMELIN()
      ' CStr formats Total with the current culture before ImporteLetras turns it into words, and
      ' the result goes into _TotalLetter.
      _TotalLetter = fciFunciones.ImporteLetras(CStr(Total))
    Catch ex As Exception
      ' The totals already written stay in place.
      Excepciones.ProcesarExcepcion(ex, "xeDocDocument.Recalcular", False, Nothing, False)
    End Try
  End Sub

  ''' <summary>
  ''' Función para obtener documento desde la colección de documentos
  ''' </summary>
  ''' <param name="lDocumentID">ID del documento</param>
  ''' <returns> Documento desde la colección</returns>
  ''' <remarks></remarks>
  Public Shared Function DocumentoID(ByVal lDocumentID As Long) As xeDocDocument
    ' Failures and the no-document case both return the ProcesarExcepcion result.
    Try
      'Inicializar
      If IsNothing(Documentos) Then Documentos = New List(Of xeDocDocument)
      'Buscar documento
      For Each xdDocumento As xeDocDocument In Documentos
        ' A linear search that returns the first cached document with this ID. An ID of 0 matches
        ' an unsaved document that GuardarDocumento has placed in the cache.
        If xdDocumento.DocumentID = lDocumentID Then Return xdDocumento
      Next
      'Verificar proceso
      If lDocumentID > 0 Then
        Dim xdDocumento As New xeDocDocument(lDocumentID)
        ' The loaded instance is returned even when its constructor caught an error, in which case
        ' it is not cached.
        Return xdDocumento
      End If
      'Terminar
      Throw New Exception("No se puede obtener documento id: " & lDocumentID)
    Catch ex As Exception
      Return Excepciones.ProcesarExcepcion(ex, "xeDocDocument.DocumentoID", False, Nothing, False)
    End Try
  End Function

  ''' <summary>
  ''' Función para extraer el siguiente folio de documento
  ''' </summary>
  ''' <param name="lDocumentTypeID">ID tipo de documento</param>
  ''' <param name="lDocRecipientID">ID del recipiente</param>
  ''' <param name="lModuleID">Identificador de módulo (si aplica)</param>
  ''' <returns>Folio del documento</returns>
  ''' <remarks></remarks>
  Public Shared Function FolioDocumento(ByVal lDocumentTypeID As Long, Optional ByVal lDocRecipientID As Long = 0, Optional ByVal lModuleID As Long = 0) As String
    ' Returns the next folio as text, or the ProcesarExcepcion result on failure.
    Try
      'Buscar el último documento generado
      Dim xtDocumentos As NucleoBaseDatos.TablaBase = NucleoBaseDatos.TablaBase.s("docDocument")
      Dim sFiltros As New List(Of String)
      sFiltros.Add(NucleoBaseDatos.GeneradorSQL.InCondicion("DocumentTypeID", CStr(lDocumentTypeID), "", "="))
      ' Deleted documents and documents with no folio do not count toward the next folio.
      sFiltros.Add(NucleoBaseDatos.GeneradorSQL.InCondicion("DeletedOn", "null", "", " is "))
      sFiltros.Add(NucleoBaseDatos.GeneradorSQL.InCondicion("Folio", "null", "", " is not "))
      ' Recipient and module narrow the search only when they are above 0; at 0 every recipient or
      ' every module is searched.
      If lDocRecipientID > 0 Then sFiltros.Add(NucleoBaseDatos.GeneradorSQL.InCondicion("DocRecipientID", CStr(lDocRecipientID), "", "="))
      If lModuleID > 0 Then sFiltros.Add(NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(lModuleID), "", "="))
      ' Filters are joined with AND, so a row must meet every condition added above.
      Dim sFolios As List(Of String) = xtDocumentos.ListaColumna(sFiltros.ToArray, "Folio", "AND")
      Dim lFolio As Long = 0
      For Each sFolio As String In sFolios
        ' Val reads the leading digits of each folio, so "12" and "12B" both give 12, and a folio
        ' that does not start with a digit, such as "A3", gives 0.
        If Val(sFolio) > lFolio Then lFolio = CLng(Val(sFolio))
      Next
      'Calcular siguiente folio
      lFolio = lFolio + 1
      ' One more than the highest number found. Folios "7", "12" and "A3" give "13", and no
      ' matching rows give "1". FolioPrefix plays no part.
      Return CStr(lFolio)
    Catch ex As Exception
      Return Excepciones.ProcesarExcepcion(ex, "xeDocDocument.FolioDocumento", False, Nothing, False)
    End Try
  End Function

#End Region

End Class
