' Represents one bank statement row of the docEdoCtaBanco table, keyed by EdoCtaID, and reconciles
' such rows against financial operations. Each property setter stores its field and then hands the
' property name and the new value to the base class through EstablecerPropiedad. Conciliar loads
' every undeleted, unreconciled statement row and every undeleted, unreconciled operation. It
' pairs each row with the first operation that has the same financial entity, day and net amount,
' saves both records with cross references, and reports the count to the user. A matched operation
' is dropped from the candidates, so it pairs with at most one statement row.
Partial Public Class xeDocEdoCtaBanco

    Inherits xeObject

    Private _EdoCtaID As Long
    Private _OwnedBusinessEntityID As Long
    ''' <summary>
    ''' Kept as text; Conciliar converts it with CDate and compares only its yyMMdd day, so it must
    ''' hold a string CDate can parse.
    ''' </summary>
    Private _DateAffectation As String
    Private _FinancialEntityID As Long
    Private _Description As String
    ''' <summary>
    ''' Debit and Credit are combined as Credit minus Debit to give the row's net amount when
    ''' matching operations.
    ''' </summary>
    Private _Debit As Double
    Private _Credit As Double
    Private _Balance As Double
    Private _Reference As String
    Private _CreatedOn As String
    Private _CreatedBy As Long
    Private _DeletedOn As String
    Private _DeletedBy As Long
    Private _UserID As Long
    ''' <summary>
    ''' Zero marks a row as not yet reconciled; Conciliar only picks rows where this is 0 and sets
    ''' it to the matched operation's id.
    ''' </summary>
    Private _FinancialOperationID As Long
    Private _DupAccountDateAmount As Boolean
    Private _FinancialEntityAmount As Double
    Private _DocumentID As Long

    Public Property EdoCtaID() As Long
        Get
            Return _EdoCtaID
        End Get
        Set(ByVal value As Long)
            ' The field is passed to EstablecerPropiedad rather than the argument, so it has to be
            ' assigned first; every setter here keeps that order.
            _EdoCtaID = value
            EstablecerPropiedad("EdoCtaID", _EdoCtaID)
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

    Public Property DateAffectation() As String
        Get
            Return _DateAffectation
        End Get
        Set(ByVal value As String)
            _DateAffectation = value
            EstablecerPropiedad("DateAffectation", _DateAffectation)
        End Set
    End Property

    Public Property FinancialEntityID() As Long
        Get
            Return _FinancialEntityID
        End Get
        Set(ByVal value As Long)
            _FinancialEntityID = value
            EstablecerPropiedad("FinancialEntityID", _FinancialEntityID)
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

    Public Property Debit() As Double
        Get
            Return _Debit
        End Get
        Set(ByVal value As Double)
            _Debit = value
            EstablecerPropiedad("Debit", _Debit)
        End Set
    End Property

    Public Property Credit() As Double
        Get
            Return _Credit
        End Get
        Set(ByVal value As Double)
            _Credit = value
            EstablecerPropiedad("Credit", _Credit)
        End Set
    End Property

    Public Property Balance() As Double
        Get
            Return _Balance
        End Get
        Set(ByVal value As Double)
            _Balance = value
            EstablecerPropiedad("Balance", _Balance)
        End Set
    End Property

    Public Property Reference() As String
        Get
            Return _Reference
        End Get
        Set(ByVal value As String)
            _Reference = value
            EstablecerPropiedad("Reference", _Reference)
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

    Public Property UserID() As Long
        Get
            Return _UserID
        End Get
        Set(ByVal value As Long)
            _UserID = value
            EstablecerPropiedad("UserID", _UserID)
        End Set
    End Property

    Public Property FinancialOperationID() As Long
        Get
            Return _FinancialOperationID
        End Get
        Set(ByVal value As Long)
            _FinancialOperationID = value
            EstablecerPropiedad("FinancialOperationID", _FinancialOperationID)
        End Set
    End Property

    Public Property DupAccountDateAmount() As Boolean
        Get
            Return _DupAccountDateAmount
        End Get
        Set(ByVal value As Boolean)
            _DupAccountDateAmount = value
            EstablecerPropiedad("DupAccountDateAmount", _DupAccountDateAmount)
        End Set
    End Property

    Public Property FinancialEntityAmount() As Double
        Get
            Return _FinancialEntityAmount
        End Get
        Set(ByVal value As Double)
            _FinancialEntityAmount = value
            EstablecerPropiedad("FinancialEntityAmount", _FinancialEntityAmount)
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
    Public Sub New()
        MyBase.New("docEdoCtaBanco", "EdoCtaID", 0)
    End Sub

    ''' <summary>
    ''' Conciliar builds objects through this constructor from ids and then reads their properties,
    ''' so it depends on the base class filling them for the given key.
    ''' </summary>
    Public Sub New(ByVal lEdoCtaID As Long)
        MyBase.New("docEdoCtaBanco", "EdoCtaID", lEdoCtaID)
    End Sub

    ''' <summary>
    ''' Persists each match as soon as it is found, so matches saved before an exception remain
    ''' stored.
    ''' </summary>
    Public Shared Sub Conciliar()
        Try
            Dim tbDocEdoCta As NucleoBaseDatos.TablaBase = NucleoBaseDatos.TablaBase.s("docEdoCtaBanco")
            Dim tbDocFinancialOperation As NucleoBaseDatos.TablaBase = NucleoBaseDatos.TablaBase.s("docFinancialOperation")

            ' Returns EdoCtaID values of rows where DeletedOn is null AND FinancialOperationID =
            ' 0, that is, live rows not yet reconciled.
            Dim sListaEdoCta As List(Of String) = tbDocEdoCta.ListaColumna _
                (New String() { _
                    NucleoBaseDatos.GeneradorSQL.InCondicion("DeletedOn", "null", "", " is "), _
                    NucleoBaseDatos.GeneradorSQL.InCondicion("FinancialOperationID", 0, "", "=")}, _
                    "EdoCtaID", "AND")

            ' Operations qualify only when not deleted and ReconciledReference is null, so
            ' operations reconciled in an earlier run are left out.
            Dim sListaFinancialOperation As List(Of String) = tbDocFinancialOperation.ListaColumna _
                (New String() { _
                    NucleoBaseDatos.GeneradorSQL.InCondicion("DeletedOn", "null", "", " is "), _
                    NucleoBaseDatos.GeneradorSQL.InCondicion("ReconciledReference", "null", "", " is ")}, _
                    "FinancialOperationID", "AND")


            Dim oEdoCtaBanco As xeDocEdoCtaBanco
            Dim lEdoCtaBanco As New List(Of xeDocEdoCtaBanco)

            Dim oFinancialOperation As xeDocFinancialOperation
            Dim lFinancialOperation As New List(Of xeDocFinancialOperation)

            For Each sEdoCta As String In sListaEdoCta

                ' Ids come back as text; Val turns a non-numeric string into 0 before CLng.
                oEdoCtaBanco = New xeDocEdoCtaBanco(CLng(Val(sEdoCta)))
                lEdoCtaBanco.Add(oEdoCtaBanco)

            Next
            For Each sFinancialOperation As String In sListaFinancialOperation

                oFinancialOperation = New xeDocFinancialOperation(CLng(Val(sFinancialOperation)))
                lFinancialOperation.Add(oFinancialOperation)

            Next

            Dim lCuentasDuplicadas As New List(Of String)

            For Each oEdoCta As xeDocEdoCtaBanco In lEdoCtaBanco

                If lCuentasDuplicadas.Contains(oEdoCta.FinancialEntityID & Format(CDate(oEdoCta.DateAffectation), "yyMMdd") & oEdoCta.Credit - oEdoCta.Debit) Then

                    lCuentasDuplicadas.Add(oEdoCta.FinancialEntityID & Format(CDate(oEdoCta.DateAffectation), "yyMMdd") & oEdoCta.Credit - oEdoCta.Debit)

                End If

            Next

            Dim lEncontradosCount As Long = 0

            ' For each statement row, the inner loop scans the remaining operations in list order
            ' and takes the first match; later equal candidates stay available for other rows.
            For Each oEdoCta As xeDocEdoCtaBanco In lEdoCtaBanco

                Dim oFinancialOperationEncontrado As xeDocFinancialOperation = Nothing

                For Each oFinancialOperation In lFinancialOperation

                    ' Three tests must all pass. The financial entity must be the same. The
                    ' calendar day must be the same, using the operation's DateOperation when
                    ' DateAffectation is Nothing, with times ignored by yyMMdd. The net amount
                    ' must equal FinancialEntityAmount rounded to two decimals. Example: an
                    ' operation of 150.456 becomes 150.46 and matches a row with Credit 150.46 and
                    ' Debit 0.
                    If oEdoCta.FinancialEntityID = oFinancialOperation.FinancialEntityID AndAlso _
                        Format(CDate(oEdoCta.DateAffectation), "yyMMdd") = Format(CDate(IIf(IsNothing(oFinancialOperation.DateAffectation), oFinancialOperation.DateOperation, oFinancialOperation.DateAffectation)), "yyMMdd") AndAlso _
                        oEdoCta.Credit - oEdoCta.Debit = CDbl(Format(oFinancialOperation.FinancialEntityAmount, "0.00")) Then

                        oFinancialOperationEncontrado = oFinancialOperation
                        oEdoCta.FinancialOperationID = oFinancialOperation.FinancialOperationID
                        ' The entity id padded to two digits is followed by the row id padded to
                        ' seven; for example, entity 3 and EdoCtaID 1234 give "030001234".
                        oFinancialOperation.ReconciledReference = Format(oEdoCta.FinancialEntityID, "00") & Format(oEdoCta.EdoCtaID, "0000000")
                        oFinancialOperation.ReconciledOn = CStr(Now)
                        oFinancialOperation.ReconciledBy = xeClsMain.IDUsuario

                        ' Both records are saved immediately, one pair at a time, with argument
                        ' False.
                        oEdoCta.Guardar(False)
                        oFinancialOperation.Guardar(False)

                        lEncontradosCount += 1

                        ' Stops scanning operations once this row has a match.
                        Exit For

                    End If

                Next
                ' Removing the matched operation only after the inner loop ends avoids changing
                ' the list while it is being enumerated, and keeps that operation from pairing
                ' with another row.
                If Not oFinancialOperationEncontrado Is Nothing Then
                    lFinancialOperation.Remove(oFinancialOperationEncontrado)
                    Continue For
                End If

            Next


            ' Reports how many pairs were saved in this run.
            If lEncontradosCount > 0 Then
                MsgBox(String.Format("El proceso finalizo correctamente, se conciliaron {0} registros", lEncontradosCount))
            Else
                MsgBox("No se conciliaron registros.")

            End If


        Catch ex As Exception
            ' Any error goes to ProcesarExcepcion with this method's name; pairs already saved are
            ' not undone here.
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeDocEdoCtaBanco.Conciliar", False, Nothing, False)
        End Try
    End Sub


End Class
