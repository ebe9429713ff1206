Option Strict Off

#Region "Imports"
Imports LANMELIN.Base.NucleoBaseDatos.BDatos
Imports LANMELIN.Base.NucleoBaseDatos.Funciones
Imports LANMELIN.Base.NucleoBaseDatos.GeneradorSQL
Imports LANMELIN.Base.NucleoWindows
Imports LANMELIN.Base.NucleoXML
Imports LANMELIN.Base.NucleoLANMELIN
#End Region

''' <summary>
''' Electronic invoicing settings of one business entity, stored in orgBusinessEntityCFD with
''' BusinessEntityID as the key. It covers certificate files and passwords, e-mail delivery
''' options, actions after processing, and folders for issued, received and payment XML.
''' </summary>
Public Class xeOrgBusinessEntityCFD
    Inherits xeObject
    ''' <summary>
    ''' Backing field for the key column. Both constructors give the base class the column name
    ''' "BusinessEntityID", and the setter passes the same string, so this field, that string and
    ''' the property name refer to one column and must stay matched.
    ''' </summary>
    Private _BusinessEntityID As Long
    ''' <summary>
    ''' This entity id is kept separate from BusinessEntityID. Nothing in this class copies one into
    ''' the other or checks that the two agree.
    ''' </summary>
    Private _CFDIBusinessEntityID As Long
    ''' <summary>
    ''' This is a plain Integer. Its setter accepts any value, including 0 and negatives, and
    ''' applies no range check.
    ''' </summary>
    Private _CFDStatusID As Integer
    Private _CFDTypeID As Integer
    ''' <summary>
    ''' It holds False, the Boolean default, until a value is assigned.
    ''' </summary>
    Private _OnTest As Boolean
    Private _SendTypeID As Integer
    ''' <summary>
    ''' Path strings in this class are stored exactly as given. The setters neither trim them nor
    ''' check that the folder or file exists, and Nothing is accepted.
    ''' </summary>
    Private _CFDDocumentsPath As String
    Private _CFDICustomXML As String
    ''' <summary>
    ''' This Integer and the three Boolean flags below it (OpenXML, OpenHTML, OpenPDF) are
    ''' independent properties. Setting one never changes the others, so callers must keep them
    ''' consistent themselves.
    ''' </summary>
    Private _ActionAfterProcessOpenFilesID As Integer
    ''' <summary>
    ''' The same holds for this Integer and the three EmailXML, EmailHTML and EmailPDF flags. No
    ''' setter here derives one from the others.
    ''' </summary>
    Private _ActionAfterProcessEmailFilesID As Integer
    Private _ActionAfterProcessOpenXML As Boolean
    Private _ActionAfterProcessOpenHTML As Boolean
    Private _ActionAfterProcessOpenPDF As Boolean
    Private _ActionAfterProcessEmailXML As Boolean
    Private _ActionAfterProcessEmailHTML As Boolean
    Private _ActionAfterProcessEmailPDF As Boolean
    ''' <summary>
    ''' This Integer selector is stored without validation. The e-mail text fields that follow are
    ''' plain strings with no address parsing in this class.
    ''' </summary>
    Private _EmailClientID As Integer
    Private _EmailFrom As String
    ''' <summary>
    ''' EmailCC and EmailBCC each hold one string. Any separator for several recipients is left to
    ''' whatever code reads them.
    ''' </summary>
    Private _EmailCC As String
    Private _EmailBCC As String
    Private _EmailSubject As String
    Private _EmailBody As String
    ''' <summary>
    ''' This is held as an opaque string. Nothing in this class reads, loads or validates it.
    ''' </summary>
    Private _LogoEmpresa As String
    ''' <summary>
    ''' The FIEL and CSD groups each hold a certificate file, a key file and a password as three
    ''' separate strings. The setters do not check that a key belongs to its certificate or that the
    ''' password matches.
    ''' </summary>
    Private _FIELFileCER As String
    Private _FIELFileKEY As String
    Private _FIELPassword As String
    Private _CSDFileCER As String
    Private _CSDFileKEY As String
    Private _CSDPassword As String
    ''' <summary>
    ''' This flag and CSDFechaVigencia are only stored here. No code in this class compares the date
    ''' with the current date or acts on the flag.
    ''' </summary>
    Private _CSDAvisarVigencia As Boolean
    Private _CSDFechaVigencia As Date
    ''' <summary>
    ''' This value is kept apart from CSDFileCER. Nothing here reads it from that file, so the two
    ''' can disagree when only one is updated.
    ''' </summary>
    Private _CSDnoCertificado As String
    ''' <summary>
    ''' This is an opaque string, stored as given.
    ''' </summary>
    Private _CBBImagen As String
    Private _CFDIContractSigned As Boolean
    ''' <summary>
    ''' The folders RutaXMLRecibidos, RutaXMLEmitidos and RutaXMLCobros are independent settings.
    ''' Nothing prevents two of them from naming the same folder.
    ''' </summary>
    Private _RutaXMLRecibidos As String
    ''' <summary>
    ''' It is kept as a String rather than a number, so its characters are stored exactly as given.
    ''' </summary>
    Private _RegistroPatronal As String
    Private _RutaXMLEmitidos As String
    Private _RutaXMLCobros As String

#Region "Propiedades"
    ''' <summary>
    ''' This is the key property. Assigning it changes only the value held here and passed on, and
    ''' nothing in this class reloads the other fields for the new id.
    ''' </summary>
    Public Property BusinessEntityID() As Long
        Get
            Return _BusinessEntityID
        End Get
        Set(ByVal Value As Long)
            _BusinessEntityID = Value
            ' Each setter in this file first stores the field and then passes its own property
            ' name as a string to EstablecerPropiedad. Nothing ties the two together at
            ' compile time, so keep the string in step with the property name when renaming
            ' either.
            EstablecerPropiedad("BusinessEntityID", _BusinessEntityID)
        End Set
    End Property
    Public Property CFDIBusinessEntityID() As Long
        Get
            Return _CFDIBusinessEntityID
        End Get
        Set(ByVal Value As Long)
            _CFDIBusinessEntityID = Value
            EstablecerPropiedad("CFDIBusinessEntityID", _CFDIBusinessEntityID)
        End Set
    End Property
    Public Property CFDStatusID() As Integer
        Get
            Return _CFDStatusID
        End Get
        Set(ByVal Value As Integer)
            _CFDStatusID = Value
            EstablecerPropiedad("CFDStatusID", _CFDStatusID)
        End Set
    End Property
    Public Property CFDTypeID() As Integer
        Get
            Return _CFDTypeID
        End Get
        Set(ByVal Value As Integer)
            _CFDTypeID = Value
            EstablecerPropiedad("CFDTypeID", _CFDTypeID)
        End Set
    End Property
    Public Property OnTest() As Boolean
        Get
            Return _OnTest
        End Get
        Set(ByVal Value As Boolean)
            _OnTest = Value
            EstablecerPropiedad("OnTest", _OnTest)
        End Set
    End Property
    Public Property SendTypeID() As Integer
        Get
            Return _SendTypeID
        End Get
        Set(ByVal Value As Integer)
            _SendTypeID = Value
            EstablecerPropiedad("SendTypeID", _SendTypeID)
        End Set
    End Property
    ''' <summary>
    ''' This path is separate from the three Ruta folder settings below. No setter derives one from
    ''' another.
    ''' </summary>
    Public Property CFDDocumentsPath() As String
        Get
            Return _CFDDocumentsPath
        End Get
        Set(ByVal Value As String)
            _CFDDocumentsPath = Value
            EstablecerPropiedad("CFDDocumentsPath", _CFDDocumentsPath)
        End Set
    End Property
    ''' <summary>
    ''' The text is held as a string. Nothing here parses it or checks that it is well-formed XML.
    ''' </summary>
    Public Property CFDICustomXML() As String
        Get
            Return _CFDICustomXML
        End Get
        Set(ByVal Value As String)
            _CFDICustomXML = Value
            EstablecerPropiedad("CFDICustomXML", _CFDICustomXML)
        End Set
    End Property
    Public Property ActionAfterProcessOpenFilesID() As Integer
        Get
            Return _ActionAfterProcessOpenFilesID
        End Get
        Set(ByVal Value As Integer)
            _ActionAfterProcessOpenFilesID = Value
            EstablecerPropiedad("ActionAfterProcessOpenFilesID", _ActionAfterProcessOpenFilesID)
        End Set
    End Property
    Public Property ActionAfterProcessEmailFilesID() As Integer
        Get
            Return _ActionAfterProcessEmailFilesID
        End Get
        Set(ByVal Value As Integer)
            _ActionAfterProcessEmailFilesID = Value
            EstablecerPropiedad("ActionAfterProcessEmailFilesID", _ActionAfterProcessEmailFilesID)
        End Set
    End Property
    Public Property ActionAfterProcessOpenXML() As Boolean
        Get
            Return _ActionAfterProcessOpenXML
        End Get
        Set(ByVal Value As Boolean)
            _ActionAfterProcessOpenXML = Value
            EstablecerPropiedad("ActionAfterProcessOpenXML", _ActionAfterProcessOpenXML)
        End Set
    End Property
    Public Property ActionAfterProcessOpenHTML() As Boolean
        Get
            Return _ActionAfterProcessOpenHTML
        End Get
        Set(ByVal Value As Boolean)
            _ActionAfterProcessOpenHTML = Value
            EstablecerPropiedad("ActionAfterProcessOpenHTML", _ActionAfterProcessOpenHTML)
        End Set
    End Property
    Public Property ActionAfterProcessOpenPDF() As Boolean
        Get
            Return _ActionAfterProcessOpenPDF
        End Get
        Set(ByVal Value As Boolean)
            _ActionAfterProcessOpenPDF = Value
            EstablecerPropiedad("ActionAfterProcessOpenPDF", _ActionAfterProcessOpenPDF)
        End Set
    End Property
    Public Property ActionAfterProcessEmailXML() As Boolean
        Get
            Return _ActionAfterProcessEmailXML
        End Get
        Set(ByVal Value As Boolean)
            _ActionAfterProcessEmailXML = Value
            EstablecerPropiedad("ActionAfterProcessEmailXML", _ActionAfterProcessEmailXML)
        End Set
    End Property
    Public Property ActionAfterProcessEmailHTML() As Boolean
        Get
            Return _ActionAfterProcessEmailHTML
        End Get
        Set(ByVal Value As Boolean)
            _ActionAfterProcessEmailHTML = Value
            EstablecerPropiedad("ActionAfterProcessEmailHTML", _ActionAfterProcessEmailHTML)
        End Set
    End Property
    Public Property ActionAfterProcessEmailPDF() As Boolean
        Get
            Return _ActionAfterProcessEmailPDF
        End Get
        Set(ByVal Value As Boolean)
            _ActionAfterProcessEmailPDF = Value
            EstablecerPropiedad("ActionAfterProcessEmailPDF", _ActionAfterProcessEmailPDF)
        End Set
    End Property
    Public Property EmailClientID() As Integer
        Get
            Return _EmailClientID
        End Get
        Set(ByVal Value As Integer)
            _EmailClientID = Value
            EstablecerPropiedad("EmailClientID", _EmailClientID)
        End Set
    End Property
    Public Property EmailFrom() As String
        Get
            Return _EmailFrom
        End Get
        Set(ByVal Value As String)
            _EmailFrom = Value
            EstablecerPropiedad("EmailFrom", _EmailFrom)
        End Set
    End Property
    Public Property EmailCC() As String
        Get
            Return _EmailCC
        End Get
        Set(ByVal Value As String)
            _EmailCC = Value
            EstablecerPropiedad("EmailCC", _EmailCC)
        End Set
    End Property
    Public Property EmailBCC() As String
        Get
            Return _EmailBCC
        End Get
        Set(ByVal Value As String)
            _EmailBCC = Value
            EstablecerPropiedad("EmailBCC", _EmailBCC)
        End Set
    End Property
    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(ByVal Value As String)
            _EmailSubject = Value
            EstablecerPropiedad("EmailSubject", _EmailSubject)
        End Set
    End Property
    Public Property EmailBody() As String
        Get
            Return _EmailBody
        End Get
        Set(ByVal Value As String)
            _EmailBody = Value
            EstablecerPropiedad("EmailBody", _EmailBody)
        End Set
    End Property
    Public Property LogoEmpresa() As String
        Get
            Return _LogoEmpresa
        End Get
        Set(ByVal Value As String)
            _LogoEmpresa = Value
            EstablecerPropiedad("LogoEmpresa", _LogoEmpresa)
        End Set
    End Property
    Public Property FIELFileCER() As String
        Get
            Return _FIELFileCER
        End Get
        Set(ByVal Value As String)
            _FIELFileCER = Value
            EstablecerPropiedad("FIELFileCER", _FIELFileCER)
        End Set
    End Property
    Public Property FIELFileKEY() As String
        Get
            Return _FIELFileKEY
        End Get
        Set(ByVal Value As String)
            _FIELFileKEY = Value
            EstablecerPropiedad("FIELFileKEY", _FIELFileKEY)
        End Set
    End Property
    Public Property FIELPassword() As String
        Get
            Return _FIELPassword
        End Get
        Set(ByVal Value As String)
            _FIELPassword = Value
            EstablecerPropiedad("FIELPassword", _FIELPassword)
        End Set
    End Property
    Public Property CSDFileCER() As String
        Get
            Return _CSDFileCER
        End Get
        Set(ByVal Value As String)
            _CSDFileCER = Value
            EstablecerPropiedad("CSDFileCER", _CSDFileCER)
        End Set
    End Property
    Public Property CSDFileKEY() As String
        Get
            Return _CSDFileKEY
        End Get
        Set(ByVal Value As String)
            _CSDFileKEY = Value
            EstablecerPropiedad("CSDFileKEY", _CSDFileKEY)
        End Set
    End Property
    Public Property CSDPassword() As String
        Get
            Return _CSDPassword
        End Get
        Set(ByVal Value As String)
            _CSDPassword = Value
            EstablecerPropiedad("CSDPassword", _CSDPassword)
        End Set
    End Property
    Public Property CSDAvisarVigencia As Boolean
        Get
            Return _CSDAvisarVigencia
        End Get
        Set(value As Boolean)
            _CSDAvisarVigencia = value
            EstablecerPropiedad("CSDAvisarVigencia", _CSDAvisarVigencia)
        End Set
    End Property
    ''' <summary>
    ''' Until it is set, this property holds the default value of Date, which is its minimum
    ''' value.
    ''' </summary>
    Public Property CSDFechaVigencia As Date
        Get
            Return _CSDFechaVigencia
        End Get
        Set(value As Date)
            ' Any Date, including its minimum default, is stored and passed on unchanged. No range
            ' check is made here.
            _CSDFechaVigencia = value
            EstablecerPropiedad("CSDFechaVigencia", _CSDFechaVigencia)
        End Set
    End Property
    Public Property CSDnoCertificado() As String
        Get
            Return _CSDnoCertificado
        End Get
        Set(ByVal Value As String)
            _CSDnoCertificado = Value
            EstablecerPropiedad("CSDnoCertificado", _CSDnoCertificado)
        End Set
    End Property
    Public Property CBBImagen() As String
        Get
            Return _CBBImagen
        End Get
        Set(ByVal Value As String)
            _CBBImagen = Value
            EstablecerPropiedad("CBBImagen", _CBBImagen)
        End Set
    End Property
    Public Property CFDIContractSigned() As Boolean
        Get
            Return _CFDIContractSigned
        End Get
        Set(ByVal Value As Boolean)
            _CFDIContractSigned = Value
            EstablecerPropiedad("CFDIContractSigned", _CFDIContractSigned)
        End Set
    End Property
    Public Property RutaXMLRecibidos() As String
        Get
            Return _RutaXMLRecibidos
        End Get
        Set(ByVal Value As String)
            _RutaXMLRecibidos = Value
            EstablecerPropiedad("RutaXMLRecibidos", _RutaXMLRecibidos)
        End Set
    End Property
    Public Property RegistroPatronal() As String
        Get
            Return _RegistroPatronal
        End Get
        Set(ByVal Value As String)
            _RegistroPatronal = Value
            EstablecerPropiedad("RegistroPatronal", _RegistroPatronal)
        End Set
    End Property
    Public Property RutaXMLEmitidos() As String
        Get
            Return _RutaXMLEmitidos
        End Get
        Set(ByVal Value As String)
            _RutaXMLEmitidos = Value
            EstablecerPropiedad("RutaXMLEmitidos", _RutaXMLEmitidos)
        End Set
    End Property
    Public Property RutaXMLCobros() As String
        Get
            Return _RutaXMLCobros
        End Get
        Set(ByVal Value As String)
            _RutaXMLCobros = Value
            EstablecerPropiedad("RutaXMLCobros", _RutaXMLCobros)
        End Set
    End Property
#End Region

#Region "New"
    ''' <summary>
    ''' Passes -1 as the key value, whereas xeOrgProductKardex and xeOrgProductUnitConversion
    ''' pass 0.
    ''' </summary>
    Sub New()
        MyBase.New("orgBusinessEntityCFD", "BusinessEntityID", -1)
    End Sub
    Sub New(ByVal lBusinessEntityID As Long)
        ' MyBase.New has to be the first statement, so it sits outside the Try below. An exception
        ' raised by the base constructor reaches the caller directly. The id is passed through
        ' unchanged, so 0 and negative values reach the base constructor as well.
        MyBase.New("orgBusinessEntityCFD", "BusinessEntityID", lBusinessEntityID)
        Try
        Catch ex As Exception
            ProcesarExcepcion(ex, "xeOrgBusinessEntityCFD.New")
        End Try
    End Sub
#End Region

End Class

''' <summary>
''' One stock movement, stored in orgProductKardex and keyed by StockTransactionID. Besides its
''' columns, it holds Documento, Partida and Producto objects, which are built from the id
''' fields.
''' </summary>
Public Class xeOrgProductKardex
    Inherits xeObject

    ''' <summary>
    ''' Key of the movement. Both constructors name "StockTransactionID" as the key column, and the
    ''' parameterless one passes 0 as its value.
    ''' </summary>
    Private _StockTransactionID As Long
    ''' <summary>
    ''' It holds the minimum Date value until something assigns it.
    ''' </summary>
    Private _DateTransaction As Date
    ''' <summary>
    ''' Only the id is stored. Unlike ProductID and DocumentID, setting it builds no related object.
    ''' </summary>
    Private _DepotID As Long
    ''' <summary>
    ''' The ProductID setter and both constructors read this field to build Producto.
    ''' </summary>
    Private _ProductID As Long
    ''' <summary>
    ''' The DocumentID setter and both constructors read this field to build Documento.
    ''' </summary>
    Private _DocumentID As Long
    ''' <summary>
    ''' Only the two constructors read this field, to build Partida.
    ''' </summary>
    Private _DocumentItemID As Long
    ''' <summary>
    ''' Quantities, prices and values in this class are Double, so they carry binary floating-point
    ''' rounding. For example, 0.1 + 0.2 does not compare equal to 0.3.
    ''' </summary>
    Private _Quantity As Double
    ''' <summary>
    ''' It is stored independently of Quantity. Nothing here checks that it stays within Quantity or
    ''' recomputes it.
    ''' </summary>
    Private _QuantityToBeDelivered As Double
    Private _AmountPrice As Double
    ''' <summary>
    ''' The flag is only stored. Nothing in this class excludes a cancelled movement from a
    ''' calculation or resets its quantities.
    ''' </summary>
    Private _Cancelled As Boolean
    ''' <summary>
    ''' The id is stored as a plain Long and holds 0 until assigned.
    ''' </summary>
    Private _ProductImportID As Long
    ''' <summary>
    ''' DepotValue and DepotValueAverage are stored as given. Nothing in this class derives the
    ''' average from the value or from the quantities.
    ''' </summary>
    Private _DepotValue As Double
    Private _DepotValueAverage As Double
    ''' <summary>
    ''' It is independent of Quantity, and setting one never updates the other.
    ''' </summary>
    Private _QuantityImport As Double

#Region "Propiedades"
    ''' <summary>
    ''' Assigning the key does not rebuild Documento, Partida or Producto. Those objects keep
    ''' whatever ids they were built from.
    ''' </summary>
    Public Property StockTransactionID As Long
        Get
            Return _StockTransactionID
        End Get
        Set(ByVal Value As Long)
            _StockTransactionID = Value
            EstablecerPropiedad("StockTransactionID", _StockTransactionID)
        End Set
    End Property
    ''' <summary>
    ''' The value is stored with whatever time part it carries. Nothing here truncates it to the
    ''' day.
    ''' </summary>
    Public Property DateTransaction As Date
        Get
            Return _DateTransaction
        End Get
        Set(ByVal Value As Date)
            _DateTransaction = Value
            EstablecerPropiedad("DateTransaction", _DateTransaction)
        End Set
    End Property
    Public Property DepotID As Long
        Get
            Return _DepotID
        End Get
        Set(ByVal Value As Long)
            _DepotID = Value
            EstablecerPropiedad("DepotID", _DepotID)
        End Set
    End Property
    Public Property ProductID As Long
        Get
            Return _ProductID
        End Get
        Set(ByVal Value As Long)
            _ProductID = Value
            ' EstablecerPropiedad runs before Producto is rebuilt. If it throws, _ProductID
            ' already holds the new id while Producto still refers to the object built for the old
            ' one.
            EstablecerPropiedad("ProductID", _ProductID)
            ' Every assignment to ProductID replaces Producto with a new xeOrgProduct for that
            ' id, even when the id is unchanged. Any reference held to the previous Producto
            ' no longer follows this record.
            Me.Producto = New xeOrgProduct(_ProductID)
        End Set
    End Property
    Public Property DocumentID As Long
        Get
            Return _DocumentID
        End Get
        Set(ByVal Value As Long)
            _DocumentID = Value
            ' The same order applies as in ProductID: the new Documento is built only after
            ' EstablecerPropiedad returns.
            EstablecerPropiedad("DocumentID", _DocumentID)
            ' Each DocumentID assignment likewise builds a new xeDocDocument and replaces
            ' Documento.
            Me.Documento = New xeDocDocument(_DocumentID)
        End Set
    End Property
    Public Property DocumentItemID As Long
        Get
            Return _DocumentItemID
        End Get
        Set(ByVal Value As Long)
            ' Unlike ProductID and DocumentID, this setter leaves Partida as it was. Partida
            ' is built only in the constructors.
            _DocumentItemID = Value
            EstablecerPropiedad("DocumentItemID", _DocumentItemID)
        End Set
    End Property
    Public Property Quantity As Double
        Get
            Return _Quantity
        End Get
        Set(ByVal Value As Double)
            ' Any Double is accepted, including negatives, NaN and Infinity. Nothing here checks
            ' the sign or the range.
            _Quantity = Value
            EstablecerPropiedad("Quantity", _Quantity)
        End Set
    End Property
    Public Property QuantityToBeDelivered As Double
        Get
            Return _QuantityToBeDelivered
        End Get
        Set(ByVal Value As Double)
            _QuantityToBeDelivered = Value
            EstablecerPropiedad("QuantityToBeDelivered", _QuantityToBeDelivered)
        End Set
    End Property
    Public Property AmountPrice As Double
        Get
            Return _AmountPrice
        End Get
        Set(ByVal Value As Double)
            ' As with Quantity, any Double is stored. No rounding to a currency precision happens
            ' in this setter.
            _AmountPrice = Value
            EstablecerPropiedad("AmountPrice", _AmountPrice)
        End Set
    End Property
    Public Property Cancelled As Boolean
        Get
            Return _Cancelled
        End Get
        Set(ByVal Value As Boolean)
            _Cancelled = Value
            EstablecerPropiedad("Cancelled", _Cancelled)
        End Set
    End Property
    Public Property ProductImportID As Long
        Get
            Return _ProductImportID
        End Get
        Set(ByVal Value As Long)
            _ProductImportID = Value
            EstablecerPropiedad("ProductImportID", _ProductImportID)
        End Set
    End Property
    Public Property DepotValue As Double
        Get
            Return _DepotValue
        End Get
        Set(ByVal Value As Double)
            _DepotValue = Value
            EstablecerPropiedad("DepotValue", _DepotValue)
        End Set
    End Property
    Public Property DepotValueAverage As Double
        Get
            Return _DepotValueAverage
        End Get
        Set(ByVal Value As Double)
            _DepotValueAverage = Value
            EstablecerPropiedad("DepotValueAverage", _DepotValueAverage)
        End Set
    End Property
    Public Property QuantityImport As Double
        Get
            Return _QuantityImport
        End Get
        Set(ByVal Value As Double)
            _QuantityImport = Value
            EstablecerPropiedad("QuantityImport", _QuantityImport)
        End Set
    End Property
#End Region

#Region "Objetos"
    ''' <summary>
    ''' These are public fields rather than properties, so assigning them skips EstablecerPropiedad,
    ''' and any caller can replace them or set them to Nothing. The ProductID and DocumentID setters
    ''' overwrite Producto and Documento, so a replacement made directly lasts only until the next
    ''' such assignment.
    ''' </summary>
    Public Documento As xeDocDocument
    ''' <summary>
    ''' Partida changes only through the constructors or through direct assignment to this field.
    ''' </summary>
    Public Partida As xeDocDocumentItem
    Public Producto As xeOrgProduct
#End Region

#Region "New"
    ''' <summary>
    ''' New records pass 0 as the key value here, whereas xeOrgBusinessEntityCFD and
    ''' xeOrgBusinessEntityMainInfo pass -1.
    ''' </summary>
    Sub New()
        MyBase.New("orgProductKardex", "StockTransactionID", 0)
        ' The three related objects are built from whatever the id fields hold once MyBase.New
        ' has returned.
        Me.Producto = New xeOrgProduct(Me._ProductID)
        Me.Documento = New xeDocDocument(Me._DocumentID)
        Me.Partida = New xeDocDocumentItem(Me._DocumentItemID)
    End Sub
    Sub New(ByVal lStockTransactionID As Long)
        ' No Try guards this constructor. An exception from the base constructor, or from building
        ' any of the three related objects, reaches the caller, and no instance is returned.
        MyBase.New("orgProductKardex", "StockTransactionID", lStockTransactionID)
        ' These objects are built from the id fields as they stand after the base constructor.
        ' A later DocumentItemID assignment does not rebuild Partida.
        Me.Producto = New xeOrgProduct(Me._ProductID)
        Me.Documento = New xeDocDocument(Me._DocumentID)
        Me.Partida = New xeDocDocumentItem(Me._DocumentItemID)
    End Sub
#End Region

#Region "Métodos"
    Private Sub Calcular()
        Try
        Catch ex As Exception
        End Try
    End Sub
#End Region
End Class

''' <summary>
''' One conversion between two units of a product, stored in orgProductUnitConversion and keyed
''' by ID. UnitQty1 of Unit1 corresponds to UnitQty2 of Unit2.
''' </summary>
Public Class xeOrgProductUnitConversion
    Inherits xeObject

#Region "Variables Privadas"
    ''' <summary>
    ''' Key field. Both constructors name "ID" as the key column, and the parameterless one passes
    ''' 0.
    ''' </summary>
    Private _ID As Long
    ''' <summary>
    ''' This is the owning product id. Nothing here checks that Unit1 or Unit2 belong to that
    ''' product.
    ''' </summary>
    Private _ProductID As Long
    ''' <summary>
    ''' UnitQty1 and UnitQty2 are the two sides of the ratio used by ObtenerConversion. A 0 on
    ''' either side makes the division there yield Infinity or NaN instead of raising an error.
    ''' </summary>
    Private _UnitQty1 As Double
    ''' <summary>
    ''' ObtenerConversion matches sUnidad against Unit1 and Unit2 by string equality, so their exact
    ''' text decides which direction is used.
    ''' </summary>
    Private _Unit1 As String
    Private _UnitQty2 As Double
    Private _Unit2 As String
    ''' <summary>
    ''' It is stored as given. Nothing in this class increments it.
    ''' </summary>
    Private _VersionSync As Long
#End Region

#Region "Propiedades"
    Public Property ID As Long
        Get
            Return _ID
        End Get
        Set(value As Long)
            ' Neither constructor here assigns ID. Within this class, FiltroBase therefore changes
            ' only when ID is assigned through this property.
            _ID = value
            EstablecerPropiedad("ID", _ID)
            ' Setting ID also points FiltroBase at that ID, so the base filter follows the key
            ' on every assignment.
            FiltroBase = InCondicion("ID", _ID)
        End Set
    End Property
    Public Property ProductID As Long
        Get
            Return _ProductID
        End Get
        Set(value As Long)
            ' Changing ProductID leaves FiltroBase as the ID setter last left it.
            _ProductID = value
            EstablecerPropiedad("ProductID", _ProductID)
        End Set
    End Property
    Public Property UnitQty1 As Double
        Get
            Return _UnitQty1
        End Get
        Set(value As Double)
            ' Any value is accepted here, including 0, which ObtenerConversion later uses as a
            ' divisor or a dividend.
            _UnitQty1 = value
            EstablecerPropiedad("UnitQty1", _UnitQty1)
        End Set
    End Property
    Public Property Unit1 As String
        Get
            Return _Unit1
        End Get
        Set(value As String)
            _Unit1 = value
            EstablecerPropiedad("Unit1", _Unit1)
        End Set
    End Property
    Public Property UnitQty2 As Double
        Get
            Return _UnitQty2
        End Get
        Set(value As Double)
            _UnitQty2 = value
            EstablecerPropiedad("UnitQty2", _UnitQty2)
        End Set
    End Property
    Public Property Unit2 As String
        Get
            Return _Unit2
        End Get
        Set(value As String)
            _Unit2 = value
            EstablecerPropiedad("Unit2", _Unit2)
        End Set
    End Property
    Public Property VersionSync As Long
        Get
            Return _VersionSync
        End Get
        Set(value As Long)
            _VersionSync = value
            EstablecerPropiedad("VersionSync", _VersionSync)
        End Set
    End Property
#End Region

#Region "Contructor"
    Public Sub New()
        ' It passes 0 as the key value, like xeOrgProductKardex.
        MyBase.New("orgProductUnitConversion", "ID", 0)
    End Sub
    Public Sub New(ByVal lUnitConversionID As Long)
        ' The id is passed to the base constructor unchanged, with no check for 0 or negatives.
        MyBase.New("orgProductUnitConversion", "ID", lUnitConversionID)
    End Sub
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Converts dCantidad between the two units of this row using the ratio of UnitQty1 to
    ''' UnitQty2. sUnidad names the unit the quantity is already in, and the result is in the
    ''' other unit. Example: UnitQty1 = 1, Unit1 = "caja", UnitQty2 = 12, Unit2 = "pieza". Then
    ''' 3 in "caja" gives 12 / 1 * 3 = 36, and 24 in "pieza" gives 1 / 12 * 24 = 2.
    ''' </summary>
    Public Function ObtenerConversion(ByVal dCantidad As Double, ByVal sUnidad As String) As Double
        Try
            ' This starting 0 is the value returned when neither case assigns dConversion.
            Dim dConversion As Double = 0
            ' A unit that matches neither Unit1 nor Unit2 falls through both cases, and the
            ' method returns 0. So a result of 0 cannot tell an unknown unit from a zero
            ' quantity. When Unit1 and Unit2 hold the same text, the first case always wins
            ' and the conversion always runs from unit 1 to unit 2.
            Select Case sUnidad
                ' Select Case tests the cases in order and runs only the first match. It compares
                ' against Unit1 as it stands at call time, so changing Unit1 later changes which
                ' inputs take this branch.
                Case Me.Unit1
                    'De Unidad 1 a 2
                    dConversion = Me.UnitQty2 / Me.UnitQty1
                    ' The ratio is formed first and then scaled. For example, with UnitQty1 = 3
                    ' and UnitQty2 = 1, 6 of Unit1 gives 1 / 3 * 6, which is 2 within
                    ' floating-point rounding.
                    dConversion = dConversion * dCantidad
                Case Me.Unit2
                    'De Unidad 2 A 1
                    dConversion = Me.UnitQty1 / Me.UnitQty2
                    dConversion = dConversion * dCantidad
            End Select
            ' A negative dCantidad keeps its sign through either branch, since nothing here checks
            ' the range of the quantity.
            Return dConversion
        Catch ex As Exception
            ' The result of ProcesarExcepcion is returned here as a Double, and elsewhere in
            ' this file as a Long and as an entity. That implicit conversion relies on Option
            ' Strict Off at the top of the file.
            Return ProcesarExcepcion(ex, "xeOrgProductUnitConversion.ObtenerConversion")
        End Try
    End Function
#End Region

End Class

''' <summary>
''' Holds the main contact, fiscal address and delivery address of one business entity. It is
''' stored in orgBusinessEntityMainInfo, keyed by BusinessEntityID. The fiscal address carries
''' both names and codes for country, state, city and municipality, while the delivery address
''' carries only names.
''' </summary>
Public Class xeOrgBusinessEntityMainInfo
    Inherits xeObject

    ''' <summary>
    ''' Key field. It also decides whether the instance enters DatosEmpresas, and it is the value
    ''' InformacionEmpresaID compares.
    ''' </summary>
    Private _BusinessEntityID As Long
    Private _OfficialNumber As String
    Private _BusinessEntityPhone As String
    Private _BusinessEntityFax As String
    Private _BusinessEntityEmail As String
    Private _BusinessEntityWebPage As String
    Private _MainContactName As String
    Private _MainContactPhone As String
    Private _MainContactEmail As String
    ''' <summary>
    ''' A Long id is kept next to the fiscal address text. The setters do not keep this id and the
    ''' text fields in step.
    ''' </summary>
    Private _AddressFiscalDetailID As Long
    Private _AddressFiscalName As String
    Private _AddressFiscalCountryName As String
    Private _AddressFiscalStateProvince As String
    Private _AddressFiscalCity As String
    Private _AddressFiscalZipCode As String
    Private _AddressFiscalMunicipality As String
    Private _AddressFiscalStreet As String
    Private _AddressFiscalExtNumber As String
    Private _AddressFiscalIntNumber As String
    Private _AddressFiscalComments As String
    ''' <summary>
    ''' The delivery fields mirror the fiscal ones but have no code counterparts. Setting one group
    ''' never copies into the other.
    ''' </summary>
    Private _AddressDeliveryName As String
    Private _AddressDeliveryCountryName As String
    Private _AddressDeliveryStateProvince As String
    Private _AddressDeliveryCity As String
    Private _AddressDeliveryZipCode As String
    Private _AddressDeliveryMunicipality As String
    Private _AddressDeliveryStreet As String
    Private _AddressDeliveryExtNumber As String
    Private _AddressDeliveryIntNumber As String
    Private _AddressDeliveryComments As String
    ''' <summary>
    ''' The code fields are separate from the name fields above. Setting AddressFiscalCountryName
    ''' does not update AddressFiscalCountryCode, or the reverse, so a caller changing one must also
    ''' change the other.
    ''' </summary>
    Private _AddressFiscalCountryCode As String
    Private _AddressFiscalStateProvinceCode As String
    Private _AddressFiscalCityCode As String
    Private _AddressFiscalMunicipalityCode As String
    ''' <summary>
    ''' Like AddressFiscalDetailID, this id is stored without any link to the delivery text fields.
    ''' </summary>
    Private _AddressDeliveryDetailID As Long

#Region "Propiedades"
    ''' <summary>
    ''' Changing the key of an instance already in DatosEmpresas changes what InformacionEmpresaID
    ''' finds. A lookup by the old id no longer matches that instance, while a lookup by the new id
    ''' does.
    ''' </summary>
    Public Property BusinessEntityID() As Long
        Get
            Return _BusinessEntityID
        End Get
        Set(ByVal Value As Long)
            _BusinessEntityID = Value
            EstablecerPropiedad("BusinessEntityID", _BusinessEntityID)
        End Set
    End Property
    Public Property OfficialNumber() As String
        Get
            Return _OfficialNumber
        End Get
        Set(ByVal Value As String)
            _OfficialNumber = Value
            EstablecerPropiedad("OfficialNumber", _OfficialNumber)
        End Set
    End Property
    Public Property BusinessEntityPhone() As String
        Get
            Return _BusinessEntityPhone
        End Get
        Set(ByVal Value As String)
            _BusinessEntityPhone = Value
            EstablecerPropiedad("BusinessEntityPhone", _BusinessEntityPhone)
        End Set
    End Property
    Public Property BusinessEntityFax() As String
        Get
            Return _BusinessEntityFax
        End Get
        Set(ByVal Value As String)
            _BusinessEntityFax = Value
            EstablecerPropiedad("BusinessEntityFax", _BusinessEntityFax)
        End Set
    End Property
    Public Property BusinessEntityEmail() As String
        Get
            Return _BusinessEntityEmail
        End Get
        Set(ByVal Value As String)
            _BusinessEntityEmail = Value
            EstablecerPropiedad("BusinessEntityEmail", _BusinessEntityEmail)
        End Set
    End Property
    Public Property BusinessEntityWebPage() As String
        Get
            Return _BusinessEntityWebPage
        End Get
        Set(ByVal Value As String)
            _BusinessEntityWebPage = Value
            EstablecerPropiedad("BusinessEntityWebPage", _BusinessEntityWebPage)
        End Set
    End Property
    Public Property MainContactName() As String
        Get
            Return _MainContactName
        End Get
        Set(ByVal Value As String)
            _MainContactName = Value
            EstablecerPropiedad("MainContactName", _MainContactName)
        End Set
    End Property
    Public Property MainContactPhone() As String
        Get
            Return _MainContactPhone
        End Get
        Set(ByVal Value As String)
            _MainContactPhone = Value
            EstablecerPropiedad("MainContactPhone", _MainContactPhone)
        End Set
    End Property
    Public Property MainContactEmail() As String
        Get
            Return _MainContactEmail
        End Get
        Set(ByVal Value As String)
            _MainContactEmail = Value
            EstablecerPropiedad("MainContactEmail", _MainContactEmail)
        End Set
    End Property
    Public Property AddressFiscalDetailID() As Long
        Get
            Return _AddressFiscalDetailID
        End Get
        Set(ByVal Value As Long)
            _AddressFiscalDetailID = Value
            EstablecerPropiedad("AddressFiscalDetailID", _AddressFiscalDetailID)
        End Set
    End Property
    Public Property AddressFiscalName() As String
        Get
            Return _AddressFiscalName
        End Get
        Set(ByVal Value As String)
            _AddressFiscalName = Value
            EstablecerPropiedad("AddressFiscalName", _AddressFiscalName)
        End Set
    End Property
    Public Property AddressFiscalCountryName() As String
        Get
            Return _AddressFiscalCountryName
        End Get
        Set(ByVal Value As String)
            _AddressFiscalCountryName = Value
            EstablecerPropiedad("AddressFiscalCountryName", _AddressFiscalCountryName)
        End Set
    End Property
    Public Property AddressFiscalStateProvince() As String
        Get
            Return _AddressFiscalStateProvince
        End Get
        Set(ByVal Value As String)
            _AddressFiscalStateProvince = Value
            EstablecerPropiedad("AddressFiscalStateProvince", _AddressFiscalStateProvince)
        End Set
    End Property
    Public Property AddressFiscalCity() As String
        Get
            Return _AddressFiscalCity
        End Get
        Set(ByVal Value As String)
            _AddressFiscalCity = Value
            EstablecerPropiedad("AddressFiscalCity", _AddressFiscalCity)
        End Set
    End Property
    Public Property AddressFiscalZipCode() As String
        Get
            Return _AddressFiscalZipCode
        End Get
        Set(ByVal Value As String)
            _AddressFiscalZipCode = Value
            EstablecerPropiedad("AddressFiscalZipCode", _AddressFiscalZipCode)
        End Set
    End Property
    Public Property AddressFiscalMunicipality() As String
        Get
            Return _AddressFiscalMunicipality
        End Get
        Set(ByVal Value As String)
            _AddressFiscalMunicipality = Value
            EstablecerPropiedad("AddressFiscalMunicipality", _AddressFiscalMunicipality)
        End Set
    End Property
    Public Property AddressFiscalStreet() As String
        Get
            Return _AddressFiscalStreet
        End Get
        Set(ByVal Value As String)
            _AddressFiscalStreet = Value
            EstablecerPropiedad("AddressFiscalStreet", _AddressFiscalStreet)
        End Set
    End Property
    Public Property AddressFiscalExtNumber() As String
        Get
            Return _AddressFiscalExtNumber
        End Get
        Set(ByVal Value As String)
            _AddressFiscalExtNumber = Value
            EstablecerPropiedad("AddressFiscalExtNumber", _AddressFiscalExtNumber)
        End Set
    End Property
    Public Property AddressFiscalIntNumber() As String
        Get
            Return _AddressFiscalIntNumber
        End Get
        Set(ByVal Value As String)
            _AddressFiscalIntNumber = Value
            EstablecerPropiedad("AddressFiscalIntNumber", _AddressFiscalIntNumber)
        End Set
    End Property
    Public Property AddressFiscalComments() As String
        Get
            Return _AddressFiscalComments
        End Get
        Set(ByVal Value As String)
            _AddressFiscalComments = Value
            EstablecerPropiedad("AddressFiscalComments", _AddressFiscalComments)
        End Set
    End Property
    Public Property AddressDeliveryName() As String
        Get
            Return _AddressDeliveryName
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryName = Value
            EstablecerPropiedad("AddressDeliveryName", _AddressDeliveryName)
        End Set
    End Property
    Public Property AddressDeliveryCountryName() As String
        Get
            Return _AddressDeliveryCountryName
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryCountryName = Value
            EstablecerPropiedad("AddressDeliveryCountryName", _AddressDeliveryCountryName)
        End Set
    End Property
    Public Property AddressDeliveryStateProvince() As String
        Get
            Return _AddressDeliveryStateProvince
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryStateProvince = Value
            EstablecerPropiedad("AddressDeliveryStateProvince", _AddressDeliveryStateProvince)
        End Set
    End Property
    Public Property AddressDeliveryCity() As String
        Get
            Return _AddressDeliveryCity
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryCity = Value
            EstablecerPropiedad("AddressDeliveryCity", _AddressDeliveryCity)
        End Set
    End Property
    Public Property AddressDeliveryZipCode() As String
        Get
            Return _AddressDeliveryZipCode
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryZipCode = Value
            EstablecerPropiedad("AddressDeliveryZipCode", _AddressDeliveryZipCode)
        End Set
    End Property
    Public Property AddressDeliveryMunicipality() As String
        Get
            Return _AddressDeliveryMunicipality
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryMunicipality = Value
            EstablecerPropiedad("AddressDeliveryMunicipality", _AddressDeliveryMunicipality)
        End Set
    End Property
    Public Property AddressDeliveryStreet() As String
        Get
            Return _AddressDeliveryStreet
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryStreet = Value
            EstablecerPropiedad("AddressDeliveryStreet", _AddressDeliveryStreet)
        End Set
    End Property
    Public Property AddressDeliveryExtNumber() As String
        Get
            Return _AddressDeliveryExtNumber
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryExtNumber = Value
            EstablecerPropiedad("AddressDeliveryExtNumber", _AddressDeliveryExtNumber)
        End Set
    End Property
    Public Property AddressDeliveryIntNumber() As String
        Get
            Return _AddressDeliveryIntNumber
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryIntNumber = Value
            EstablecerPropiedad("AddressDeliveryIntNumber", _AddressDeliveryIntNumber)
        End Set
    End Property
    Public Property AddressDeliveryComments() As String
        Get
            Return _AddressDeliveryComments
        End Get
        Set(ByVal Value As String)
            _AddressDeliveryComments = Value
            EstablecerPropiedad("AddressDeliveryComments", _AddressDeliveryComments)
        End Set
    End Property
    Public Property AddressFiscalCountryCode() As String
        Get
            Return _AddressFiscalCountryCode
        End Get
        Set(ByVal Value As String)
            _AddressFiscalCountryCode = Value
            EstablecerPropiedad("AddressFiscalCountryCode", _AddressFiscalCountryCode)
        End Set
    End Property
    Public Property AddressFiscalStateProvinceCode() As String
        Get
            Return _AddressFiscalStateProvinceCode
        End Get
        Set(ByVal Value As String)
            _AddressFiscalStateProvinceCode = Value
            EstablecerPropiedad("AddressFiscalStateProvinceCode", _AddressFiscalStateProvinceCode)
        End Set
    End Property
    Public Property AddressFiscalCityCode() As String
        Get
            Return _AddressFiscalCityCode
        End Get
        Set(ByVal Value As String)
            _AddressFiscalCityCode = Value
            EstablecerPropiedad("AddressFiscalCityCode", _AddressFiscalCityCode)
        End Set
    End Property
    Public Property AddressFiscalMunicipalityCode() As String
        Get
            Return _AddressFiscalMunicipalityCode
        End Get
        Set(ByVal Value As String)
            _AddressFiscalMunicipalityCode = Value
            EstablecerPropiedad("AddressFiscalMunicipalityCode", _AddressFiscalMunicipalityCode)
        End Set
    End Property
    Public Property AddressDeliveryDetailID() As Long
        Get
            Return _AddressDeliveryDetailID
        End Get
        Set(ByVal Value As Long)
            _AddressDeliveryDetailID = Value
            EstablecerPropiedad("AddressDeliveryDetailID", _AddressDeliveryDetailID)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' A cache shared by every instance and every caller in the process. In this class, entries
    ''' are only ever added. Nothing here removes or reloads an entry, so a cached instance
    ''' keeps whatever values it held when it was first built.
    ''' </summary>
    Public Shared DatosEmpresas As New List(Of xeOrgBusinessEntityMainInfo)
#Region "New"
    ''' <summary>
    ''' Parameterless instances pass -1 as the key value and are never added to DatosEmpresas.
    ''' </summary>
    Sub New()
        MyBase.New("orgBusinessEntityMainInfo", "BusinessEntityID", -1)
    End Sub
    Sub New(ByVal lBusinessEntityID As Long)
        ' MyBase.New must come first, so it lies outside the Try below. An exception from it
        ' reaches the caller, and the instance is never added to the cache.
        MyBase.New("orgBusinessEntityMainInfo", "BusinessEntityID", lBusinessEntityID)
        Try
            ' The instance joins the cache only when BusinessEntityID is positive once the
            ' base constructor has returned. Calling this constructor directly skips the
            ' lookup in InformacionEmpresaID, so the same id can be added more than once. The
            ' lookup then returns the earliest one.
            If BusinessEntityID > 0 Then xeOrgBusinessEntityMainInfo.DatosEmpresas.Add(Me)
        Catch ex As Exception
            ' The result of ProcesarExcepcion is discarded here. The constructor still completes
            ' and returns the instance, whether or not the Add ran.
            ProcesarExcepcion(ex, "xeOrgBusinessEntityMainInfo.New")
        End Try
    End Sub
    ''' <summary>
    ''' Any exception from Guardar goes to ProcesarExcepcion, and its result is returned in
    ''' place of the saved id.
    ''' </summary>
    Public Function GuardarInformacionEmpresa() As Long
        Try
            ' Guardar is given True, and whatever it returns goes straight back to the caller as
            ' the Long result.
            Return Guardar(True)
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "xeOrgBusinessEntityMainInfo.New")
        End Try
    End Function
    ''' <summary>
    ''' Returns the cached instance for the id, or builds a new one, which the constructor
    ''' caches itself. Callers share the returned object, so a change made through it is seen by
    ''' every other caller that looks up the same id.
    ''' </summary>
    Public Shared Function InformacionEmpresaID(ByVal lBusinessEntityID As Long) As xeOrgBusinessEntityMainInfo
        Try
            ' This exception is caught just below, so the caller receives the result of
            ' ProcesarExcepcion instead of the exception. Zero and negative ids both take this
            ' path.
            If lBusinessEntityID < 1 Then Throw New Exception("No se puede cargar la informacion de empresa id 0")

            ' This is a linear search, and the first match in insertion order wins.
            For Each InfoEmpresa As xeOrgBusinessEntityMainInfo In xeOrgBusinessEntityMainInfo.DatosEmpresas
                ' Each entry's current BusinessEntityID is compared, not the id it was cached
                ' under.
                If InfoEmpresa.BusinessEntityID = lBusinessEntityID Then
                    ' Returning from inside the loop ends the For Each before the list can change.
                    ' The constructor that adds to DatosEmpresas runs only after the loop has
                    ' finished, so the list is never modified while it is being enumerated.
                    Return InfoEmpresa
                End If
            Next

            ' On a miss, the new instance adds itself to DatosEmpresas only when its
            ' BusinessEntityID is positive after the base constructor. Otherwise, every later
            ' call for this id builds yet another instance.
            Return New xeOrgBusinessEntityMainInfo(lBusinessEntityID)
        Catch ex As Exception
            ' The new instance's base constructor is called inside this Try. An exception it
            ' raises therefore ends here too, rather than reaching the caller.
            Return ProcesarExcepcion(ex, "xeOrgBusinessEntityMainInfo.New")
        End Try
    End Function
#End Region

End Class
