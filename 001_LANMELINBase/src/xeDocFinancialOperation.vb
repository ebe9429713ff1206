Partial Public Class xeDocFinancialOperation

    Inherits xeObject

    ''' <summary>
    ''' Financial operation record for the docFinancialOperation table. In
    ''' xeDocEdoCtaBanco.Conciliar an operation counts as open while DeletedOn and
    ''' ReconciledReference are both null.
    ''' </summary>
    Private _FinancialOperationID As Long
    ''' <summary>
    ''' Every backing field starts at its type's default until it is assigned: 0 for the Long,
    ''' Integer and Double fields and Nothing for the String fields. An unset date such as
    ''' _DeletedOn therefore reads as Nothing, not as an empty string.
    ''' </summary>
    Private _AltID As Long
    Private _ModuleID As Long
    ''' <summary>
    ''' DocRecipientID and DocumentTypeID are Integer, while the other IDs are Long. Values above
    ''' 2,147,483,647 cannot be held here, and a larger Long converted to Integer throws an
    ''' OverflowException.
    ''' </summary>
    Private _DocRecipientID As Integer
    Private _DocumentTypeID As Integer
    Private _OwnedBusinessEntityID As Long
    Private _BusinessEntityID As Long
    ''' <summary>
    ''' Dates are kept as String. Comparing or sorting two of these fields compares text, not
    ''' moments, so "10/01" sorts before "9/30". Parse the text before doing any date arithmetic.
    ''' </summary>
    Private _DateOperation As String
    Private _DateAffectation As String
    Private _FinancialEntityID As Long
    Private _CostCenterID As Long
    Private _ProjectID As Long
    Private _DebitCreditCoef As Integer
    ''' <summary>
    ''' The amounts are Double, which is binary floating point. A value like 0.1 is stored only
    ''' approximately: 0.1 + 0.2 gives 0.30000000000000004, which differs from 0.3 when compared raw
    ''' but formats as "0.30" at two decimals.
    ''' </summary>
    Private _Amount As Double
    Private _CurrencyID As Long
    Private _FinancialEntityAmount As Double
    Private _Rate As Double
    Private _AmountRate As Double
    Private _PaymentMethodID As Long
    Private _Description As String
    Private _PartialityNumber As Integer
    Private _PartialityTotal As Integer
    Private _Reference As String
    ''' <summary>
    ''' Each audit pair stores a date as String and a user ID as Long, through separate properties.
    ''' Nothing here keeps them in step, so setting CancelledOn leaves CancelledBy at whatever it
    ''' held.
    ''' </summary>
    Private _CancelledOn As String
    Private _CancelledBy As Long
    Private _CreatedOn As String
    Private _CreatedBy As Long
    Private _DeletedOn As String
    Private _DeletedBy As Long
    Private _ValidatedOn As String
    Private _ValidateBy As Long
    Private _UserID As Long
    Private _PersonEntityID As Long
    Private _DocumentID As Long
    Private _DocumentItemID As Long
    Private _ReconciledOn As String
    Private _ReconciledBy As Long
    Private _ReconciledReference As String
    Private _TotalLetter As String
    Private _BalanceAccount As Double
    Private _ContactID As Long
    Private _Comments As String
    Private _RFC As String
    Private _RecipientName As String
    Private _AcreedorDeudorFinancialEntityID As Long
    Private _TransferID As Long
    Private _CloseTurnID As Long
    Private _EdoCtaID As Long
    Private _DocumentNumber As Long
    Private _FolioPrefix As String
    Private _Folio As String

    ''' <summary>
    ''' Every property follows the same pattern. The setter stores the value in the backing field
    ''' first and then hands the literal name string and that stored value to the inherited
    ''' EstablecerPropiedad. The getter only returns the field. Because the name is a string
    ''' literal, renaming a property does not change what is passed to the base class.
    ''' </summary>
    Public Property FinancialOperationID() As Long
        Get
            Return _FinancialOperationID
        End Get
        Set(ByVal value As Long)
            _FinancialOperationID = value
            ' The constructors hand the ID to MyBase.New and do not assign _FinancialOperationID
            ' themselves, so this field holds a value only once this setter runs.
            EstablecerPropiedad("FinancialOperationID", _FinancialOperationID)
        End Set
    End Property

    Public Property AltID() As Long
        Get
            Return _AltID
        End Get
        Set(ByVal value As Long)
            _AltID = value
            EstablecerPropiedad("AltID", _AltID)
        End Set
    End Property

    Public Property ModuleID() As Long
        Get
            Return _ModuleID
        End Get
        Set(ByVal value As Long)
            _ModuleID = value
            EstablecerPropiedad("ModuleID", _ModuleID)
        End Set
    End Property

    Public Property DocRecipientID() As Integer
        Get
            Return _DocRecipientID
        End Get
        Set(ByVal value As Integer)
            _DocRecipientID = value
            ' The value passed on here is an Integer, unlike the Long passed by most ID setters.
            EstablecerPropiedad("DocRecipientID", _DocRecipientID)
        End Set
    End Property

    Public Property DocumentTypeID() As Integer
        Get
            Return _DocumentTypeID
        End Get
        Set(ByVal value As Integer)
            _DocumentTypeID = value
            EstablecerPropiedad("DocumentTypeID", _DocumentTypeID)
        End Set
    End Property

    Public Property OwnedBusinessEntityID() As Long
        Get
            Return _OwnedBusinessEntityID
        End Get
        Set(ByVal value As Long)
            _OwnedBusinessEntityID = value
            EstablecerPropiedad("OwnedBusinessEntityID", _OwnedBusinessEntityID)
        End Set
    End Property

    Public Property BusinessEntityID() As Long
        Get
            Return _BusinessEntityID
        End Get
        Set(ByVal value As Long)
            _BusinessEntityID = value
            EstablecerPropiedad("BusinessEntityID", _BusinessEntityID)
        End Set
    End Property

    ''' <summary>
    ''' Conciliar uses this as the matching date only when DateAffectation is Nothing.
    ''' </summary>
    Public Property DateOperation() As String
        Get
            Return _DateOperation
        End Get
        Set(ByVal value As String)
            ' No parsing or validation happens on set. A malformed or empty date string is stored
            ' and passed to EstablecerPropiedad as is.
            _DateOperation = value
            EstablecerPropiedad("DateOperation", _DateOperation)
        End Set
    End Property

    ''' <summary>
    ''' Dates are held as text. Conciliar formats this one with "yyMMdd" and uses DateOperation
    ''' instead when it is Nothing. An empty string is not Nothing, so it does not trigger that
    ''' fallback.
    ''' </summary>
    Public Property DateAffectation() As String
        Get
            Return _DateAffectation
        End Get
        Set(ByVal value As String)
            _DateAffectation = value
            EstablecerPropiedad("DateAffectation", _DateAffectation)
        End Set
    End Property

    ''' <summary>
    ''' Must equal the statement entry's FinancialEntityID for Conciliar to pair the two.
    ''' </summary>
    Public Property FinancialEntityID() As Long
        Get
            Return _FinancialEntityID
        End Get
        Set(ByVal value As Long)
            ' FinancialEntityID and AcreedorDeudorFinancialEntityID are independent fields, and
            ' setting one does not touch the other.
            _FinancialEntityID = value
            EstablecerPropiedad("FinancialEntityID", _FinancialEntityID)
        End Set
    End Property

    Public Property CostCenterID() As Long
        Get
            Return _CostCenterID
        End Get
        Set(ByVal value As Long)
            _CostCenterID = value
            EstablecerPropiedad("CostCenterID", _CostCenterID)
        End Set
    End Property

    Public Property ProjectID() As Long
        Get
            Return _ProjectID
        End Get
        Set(ByVal value As Long)
            _ProjectID = value
            EstablecerPropiedad("ProjectID", _ProjectID)
        End Set
    End Property

    Public Property DebitCreditCoef() As Integer
        Get
            Return _DebitCreditCoef
        End Get
        Set(ByVal value As Integer)
            _DebitCreditCoef = value
            EstablecerPropiedad("DebitCreditCoef", _DebitCreditCoef)
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Return _Amount
        End Get
        Set(ByVal value As Double)
            ' Amount, FinancialEntityAmount, Rate and AmountRate are independent fields, and no
            ' setter here updates another. Callers must keep any relation among them themselves.
            _Amount = value
            EstablecerPropiedad("Amount", _Amount)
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
    ''' Conciliar rounds this to two decimals with "0.00" and compares it with the statement's
    ''' Credit - Debit. A statement debit therefore matches only a negative amount, so Debit 500
    ''' needs -500.00.
    ''' </summary>
    Public Property FinancialEntityAmount() As Double
        Get
            Return _FinancialEntityAmount
        End Get
        Set(ByVal value As Double)
            _FinancialEntityAmount = value
            EstablecerPropiedad("FinancialEntityAmount", _FinancialEntityAmount)
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Return _Rate
        End Get
        Set(ByVal value As Double)
            _Rate = value
            EstablecerPropiedad("Rate", _Rate)
        End Set
    End Property

    Public Property AmountRate() As Double
        Get
            Return _AmountRate
        End Get
        Set(ByVal value As Double)
            ' AmountRate is not computed from Amount and Rate. Setting Amount to 100 and Rate to
            ' 20 leaves AmountRate at 0 until it is assigned.
            _AmountRate = value
            EstablecerPropiedad("AmountRate", _AmountRate)
        End Set
    End Property

    Public Property PaymentMethodID() As Long
        Get
            Return _PaymentMethodID
        End Get
        Set(ByVal value As Long)
            _PaymentMethodID = value
            EstablecerPropiedad("PaymentMethodID", _PaymentMethodID)
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
            EstablecerPropiedad("Description", _Description)
        End Set
    End Property

    Public Property PartialityNumber() As Integer
        Get
            Return _PartialityNumber
        End Get
        Set(ByVal value As Integer)
            ' PartialityNumber is not checked against PartialityTotal, so Number 3 with Total 2 is
            ' accepted, and so are 0 or negative values.
            _PartialityNumber = value
            EstablecerPropiedad("PartialityNumber", _PartialityNumber)
        End Set
    End Property

    Public Property PartialityTotal() As Integer
        Get
            Return _PartialityTotal
        End Get
        Set(ByVal value As Integer)
            _PartialityTotal = value
            EstablecerPropiedad("PartialityTotal", _PartialityTotal)
        End Set
    End Property

    Public Property Reference() As String
        Get
            Return _Reference
        End Get
        Set(ByVal value As String)
            ' Reference is a separate field from ReconciledReference, and writing one leaves the
            ' other unchanged.
            _Reference = value
            EstablecerPropiedad("Reference", _Reference)
        End Set
    End Property

    Public Property CancelledOn() As String
        Get
            Return _CancelledOn
        End Get
        Set(ByVal value As String)
            ' Assigning Nothing stores Nothing and passes Nothing on, while an empty string is
            ' stored and passed as an empty string. These are two distinct values to the rest of
            ' the code.
            _CancelledOn = value
            EstablecerPropiedad("CancelledOn", _CancelledOn)
        End Set
    End Property

    Public Property CancelledBy() As Long
        Get
            Return _CancelledBy
        End Get
        Set(ByVal value As Long)
            _CancelledBy = value
            EstablecerPropiedad("CancelledBy", _CancelledBy)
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

    Public Property CreatedBy() As Long
        Get
            Return _CreatedBy
        End Get
        Set(ByVal value As Long)
            _CreatedBy = value
            EstablecerPropiedad("CreatedBy", _CreatedBy)
        End Set
    End Property

    Public Property DeletedOn() As String
        Get
            Return _DeletedOn
        End Get
        Set(ByVal value As String)
            ' Conciliar only considers operations where this is null.
            _DeletedOn = value
            ' Clearing this field means assigning Nothing. Assigning "" stores a non-Nothing value
            ' instead.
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

    Public Property ValidatedOn() As String
        Get
            Return _ValidatedOn
        End Get
        Set(ByVal value As String)
            _ValidatedOn = value
            EstablecerPropiedad("ValidatedOn", _ValidatedOn)
        End Set
    End Property

    Public Property ValidateBy() As Long
        Get
            Return _ValidateBy
        End Get
        Set(ByVal value As Long)
            _ValidateBy = value
            EstablecerPropiedad("ValidateBy", _ValidateBy)
        End Set
    End Property

    Public Property UserID() As Long
        Get
            Return _UserID
        End Get
        Set(ByVal value As Long)
            ' UserID is kept apart from CreatedBy, CancelledBy, DeletedBy, ValidateBy and
            ' ReconciledBy, and none of those setters fill it in.
            _UserID = value
            EstablecerPropiedad("UserID", _UserID)
        End Set
    End Property

    Public Property PersonEntityID() As Long
        Get
            Return _PersonEntityID
        End Get
        Set(ByVal value As Long)
            _PersonEntityID = value
            EstablecerPropiedad("PersonEntityID", _PersonEntityID)
        End Set
    End Property

    Public Property DocumentID() As Long
        Get
            Return _DocumentID
        End Get
        Set(ByVal value As Long)
            _DocumentID = value
            EstablecerPropiedad("DocumentID", _DocumentID)
        End Set
    End Property

    Public Property DocumentItemID() As Long
        Get
            Return _DocumentItemID
        End Get
        Set(ByVal value As Long)
            _DocumentItemID = value
            EstablecerPropiedad("DocumentItemID", _DocumentItemID)
        End Set
    End Property

    ''' <summary>
    ''' Conciliar sets this to CStr(Now), the local time as culture-formatted text.
    ''' </summary>
    Public Property ReconciledOn() As String
        Get
            Return _ReconciledOn
        End Get
        Set(ByVal value As String)
            ' The setter stores the text unchanged, so its format is whatever the caller produced.
            _ReconciledOn = value
            EstablecerPropiedad("ReconciledOn", _ReconciledOn)
        End Set
    End Property

    ''' <summary>
    ''' Conciliar sets this to xeClsMain.IDUsuario when it reconciles the operation.
    ''' </summary>
    Public Property ReconciledBy() As Long
        Get
            Return _ReconciledBy
        End Get
        Set(ByVal value As Long)
            _ReconciledBy = value
            EstablecerPropiedad("ReconciledBy", _ReconciledBy)
        End Set
    End Property

    ''' <summary>
    ''' Conciliar writes the account with at least two digits followed by the statement EdoCtaID
    ''' with at least seven, as in "030001542". Once this is set, the operation is no longer
    ''' offered for matching.
    ''' </summary>
    Public Property ReconciledReference() As String
        Get
            Return _ReconciledReference
        End Get
        Set(ByVal value As String)
            ' The setter does not enforce the reference layout. Any text, including an empty
            ' string, is stored and passed on.
            _ReconciledReference = value
            EstablecerPropiedad("ReconciledReference", _ReconciledReference)
        End Set
    End Property

    Public Property TotalLetter() As String
        Get
            Return _TotalLetter
        End Get
        Set(ByVal value As String)
            ' TotalLetter is not derived from Amount or any other amount here. It holds only what
            ' was assigned.
            _TotalLetter = value
            EstablecerPropiedad("TotalLetter", _TotalLetter)
        End Set
    End Property

    Public Property BalanceAccount() As Double
        Get
            Return _BalanceAccount
        End Get
        Set(ByVal value As Double)
            ' BalanceAccount is stored as assigned and is not recomputed when Amount or
            ' FinancialEntityAmount changes.
            _BalanceAccount = value
            EstablecerPropiedad("BalanceAccount", _BalanceAccount)
        End Set
    End Property

    Public Property ContactID() As Long
        Get
            Return _ContactID
        End Get
        Set(ByVal value As Long)
            _ContactID = value
            EstablecerPropiedad("ContactID", _ContactID)
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return _Comments
        End Get
        Set(ByVal value As String)
            _Comments = value
            EstablecerPropiedad("Comments", _Comments)
        End Set
    End Property

    Public Property RFC() As String
        Get
            Return _RFC
        End Get
        Set(ByVal value As String)
            ' RFC is stored without any length or pattern check.
            _RFC = value
            EstablecerPropiedad("RFC", _RFC)
        End Set
    End Property

    Public Property RecipientName() As String
        Get
            Return _RecipientName
        End Get
        Set(ByVal value As String)
            _RecipientName = value
            EstablecerPropiedad("RecipientName", _RecipientName)
        End Set
    End Property

    Public Property AcreedorDeudorFinancialEntityID() As Long
        Get
            Return _AcreedorDeudorFinancialEntityID
        End Get
        Set(ByVal value As Long)
            _AcreedorDeudorFinancialEntityID = value
            EstablecerPropiedad("AcreedorDeudorFinancialEntityID", _AcreedorDeudorFinancialEntityID)
        End Set
    End Property

    Public Property TransferID() As Long
        Get
            Return _TransferID
        End Get
        Set(ByVal value As Long)
            ' TransferID and CloseTurnID default to 0 like every Long field, so 0 is what an
            ' unassigned link reads as.
            _TransferID = value
            EstablecerPropiedad("TransferID", _TransferID)
        End Set
    End Property

    Public Property CloseTurnID() As Long
        Get
            Return _CloseTurnID
        End Get
        Set(ByVal value As Long)
            _CloseTurnID = value
            EstablecerPropiedad("CloseTurnID", _CloseTurnID)
        End Set
    End Property

    ''' <summary>
    ''' Conciliar does not set this. The link it writes is FinancialOperationID on the statement
    ''' side.
    ''' </summary>
    Public Property EdoCtaID() As Long
        Get
            Return _EdoCtaID
        End Get
        Set(ByVal value As Long)
            _EdoCtaID = value
            EstablecerPropiedad("EdoCtaID", _EdoCtaID)
        End Set
    End Property

    Public Property DocumentNumber() As Long
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As Long)
            ' DocumentNumber is a Long, while Folio and FolioPrefix are text. A folio such as
            ' "00123" keeps its leading zeros as a String but becomes 123 as a Long, and one
            ' containing letters cannot be held here at all.
            _DocumentNumber = value
            EstablecerPropiedad("DocumentNumber", _DocumentNumber)
        End Set
    End Property

    Public Property FolioPrefix() As String
        Get
            Return _FolioPrefix
        End Get
        Set(ByVal value As String)
            _FolioPrefix = value
            EstablecerPropiedad("FolioPrefix", _FolioPrefix)
        End Set
    End Property

    Public Property Folio() As String
        Get
            Return _Folio
        End Get
        Set(ByVal value As String)
            ' Folio and FolioPrefix are stored separately, and nothing in this class joins them
            ' into a single string.
            _Folio = value
            EstablecerPropiedad("Folio", _Folio)
        End Set
    End Property


    ''' <summary>
    ''' Both constructors bind to docFinancialOperation keyed by FinancialOperationID. Conciliar
    ''' uses the ID overload for each open operation.
    ''' </summary>
    Public Sub New()
        ' Passes 0 as the key value where the other overload passes the caller's ID. Both
        ' overloads repeat the same table and key-column strings, so a change to either string
        ' must be made in both.
        MyBase.New("docFinancialOperation", "FinancialOperationID", 0)
    End Sub

    Public Sub New(ByVal lFinancialOperationID As Long)
        ' The ID reaches MyBase.New unchecked. A negative value is passed as is, and 0 makes this
        ' call pass exactly what New() passes.
        MyBase.New("docFinancialOperation", "FinancialOperationID", lFinancialOperationID)
    End Sub

End Class
