Imports LANMELIN.Base.NucleoBaseDatos

''' <summary>
''' One capture control of an application. The committed properties mirror the stored row, the
''' d_ properties hold design-time edits until DetenerDiseño saves or discards them, and Valor
''' holds what the user captured at run time.
''' </summary>
Public Class rtAppControl
    Inherits rtAppObject
    Implements iAppObject

    ''' <summary>
    ''' Shared by every control: GuardarDiseño writes through it and reads the newest ControlID back
    ''' from it when a control is saved for the first time.
    ''' </summary>
    Public Shared TablaBase As New TablaBase("rtAppControl", True)

    ''' <summary>
    ''' Key of the stored row; FiltrosSql matches on it, and a value below 1 marks a control that
    ''' has never been saved.
    ''' </summary>
    Public Property ControlID As Long Implements iAppObject.ID
    Public Property PlacingOrder As Long
    Public Property ControlCaption As String
    Public Property TypeControlID As Integer
    Public Property ControlStyleID As Integer
    Public Property DataID As Long
    Public Property Width As Double
    Public Property Format As String
    Public Property Detailed As Boolean
    Public Property OperationID As Integer
    Public Property Filter As String

    ''' <summary>
    ''' Carries no arguments, so handlers read Valor themselves; it fires on every assignment, even
    ''' of an equal value.
    ''' </summary>
    Public Event ValorActualizado()

    Private _Valor As Object
    ''' <summary>
    ''' Not stored. Every assignment raises ValorActualizado.
    ''' </summary>
    Public Property Valor As Object
        Get
            Return _Valor
        End Get
        Set(value As Object)
            _Valor = value
            RaiseEvent ValorActualizado()
        End Set
    End Property

    ''' <summary>
    ''' A row added in the designer grid: only the design values get defaults, as in rtAppFunction.
    ''' </summary>
    Public Sub New()
        ' The committed properties keep their defaults, so ControlID stays 0 and GuardarDiseño
        ' treats the control as new.
        d_ControlCaption = "NuevoControl"
        d_TypeControlID = EnumTipoDeControl.Texto
        d_ControlStyleID = 1
        d_Width = 100
    End Sub

    ''' <summary>
    ''' Loads only the committed properties; the d_ values keep their defaults until RevertirDiseño
    ''' copies the committed ones into them.
    ''' </summary>
    Public Sub New(AppAplicacion As rtApplication, drRegistro As DataRow)
        MyBase.New(AppAplicacion)
        CargarObjetoRegistro(drRegistro)
    End Sub

    Public Sub CargarObjetoRegistro(drRegistro As DataRow) Implements iAppObject.CargarObjetoRegistro
        Try
            With drRegistro
                ' Val reads the leading number of the text and gives 0 for an empty cell or
                ' DBNull, whose ToString is empty: a DataID of "" loads as 0.
                ControlID = Val(.Item("ControlID").ToString)
                PlacingOrder = Val(.Item("PlacingOrder").ToString)
                ControlCaption = .Item("ControlCaption").ToString
                TypeControlID = Val(.Item("TypeControlID").ToString)
                ControlStyleID = Val(.Item("ControlStyleID").ToString)
                DataID = Val(.Item("DataID").ToString)
                ' Val always takes the period as decimal separator, whatever the current culture,
                ' so "120.5" loads as 120.5.
                Width = Val(.Item("Width").ToString)
                Format = .Item("Format").ToString
                ' LogicoValido accepts only true-like values such as "True", "1" or 1; an empty
                ' cell or any other text loads as False.
                Detailed = LogicoValido(.Item("Detailed"))
                OperationID = Val(.Item("OperationID").ToString)
                Filter = .Item("Filter").ToString
            End With
        Catch ex As Exception
            ' Properties read before a failing column keep their new values; called this way,
            ' ProcesarExcepcion throws an rtExcepcion with this method added to its trail.
            ProcesarExcepcion(ex, "rtAppControl.CargarObjetoRegistro", False, Nothing, False)
        End Try
    End Sub

    Public Function FiltrosSql() As String()
        Try
            ' A one-element array holding the condition on the committed ControlID; GuardarDiseño
            ' hands it to Guardar together with "And".
            Return {GeneradorSQL.InCondicion("ControlID", ControlID, "", "=")}
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppControl.FiltrosSql", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' IDs match EnumTipoDeControl, the editors that ucControl draws. The three pick-lists type
    ''' their ID as Integer, the type of the d_ property each combo writes.
    ''' </summary>
    Public Shared Function TablaTipos() As DataTable
        Try
            Dim Tabla As New DataTable
            With Tabla
                .Columns.Add("ID", GetType(Integer))
                .Columns.Add("Nombre")
                ' Only IDs 1 and 2 have EnumTipoDeControl members; the pick-list must keep exactly
                ' IDs 1 to 4 in this order.
                .Rows.Add(1, "Texto")
                .Rows.Add(2, "Lista")
                .Rows.Add(3, "Fecha")
                .Rows.Add(4, "Casilla")
            End With
            Return Tabla
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppControl.TablaTipos", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Style 3 shows a text control as fixed text, and its detail column read-only.
    ''' </summary>
    Public Shared Function TablaEstilos() As DataTable
        Try
            Dim Tabla As New DataTable
            With Tabla
                .Columns.Add("ID", GetType(Integer))
                .Columns.Add("Nombre")
                .Rows.Add(1, "Normal")
                ' IDs jump from 1 to 3, so no style 2 is offered; a new control starts at style 1.
                .Rows.Add(3, "Solo lectura")
            End With
            Return Tabla
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppControl.TablaEstilos", False, Nothing, False)
        End Try
    End Function

    Public Shared Function TablaOperaciones() As DataTable
        Try
            Dim Tabla As New DataTable
            With Tabla
                .Columns.Add("ID", GetType(Integer))
                .Columns.Add("Nombre")
                ' 0 is the default of an Integer, so a new control and a stored empty cell, which
                ' Val reads as 0, both show "Ninguna".
                .Rows.Add(0, "Ninguna")
                .Rows.Add(1, "Suma")
                .Rows.Add(2, "Promedio")
                .Rows.Add(3, "Conteo")
            End With
            Return Tabla
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppControl.TablaOperaciones", False, Nothing, False)
        End Try
    End Function

#Region "Diseño"

    ''' <summary>
    ''' Design copies of the committed properties; ControlID has none, so the key changes only in
    ''' GuardarDiseño.
    ''' </summary>
    Public Property d_PlacingOrder As Long
    Public Property d_ControlCaption As String
    Public Property d_TypeControlID As Integer
    Public Property d_ControlStyleID As Integer
    Public Property d_DataID As Long
    Public Property d_Width As Double
    Public Property d_Format As String
    Public Property d_Detailed As Boolean
    Public Property d_OperationID As Integer
    Public Property d_Filter As String
    Public Property d_Eliminado As Boolean

    ''' <summary>
    ''' Errors from either path already carry that method's name in their trail; this catch appends
    ''' DetenerDiseño after it.
    ''' </summary>
    Public Sub DetenerDiseño(bGuardar As Boolean)
        Try
            If bGuardar Then
                GuardarDiseño()
            Else
                RevertirDiseño()
            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppControl.DetenerDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The row is found by the committed ControlID; a new control takes the last ID after the
    ''' insert. The committed values change only once the database is written.
    ''' </summary>
    Private Sub GuardarDiseño()
        Try
            ' The first statement is the owning application's, and the other ten come from the d_
            ' values, one per column; text columns pass "'" as the third argument and the rest
            ' pass an empty string.
            Dim Sentencias As String() = {Aplicacion.SentenciaAplicacion,
                                          GeneradorSQL.InSentencia("PlacingOrder", d_PlacingOrder, ""),
                                          GeneradorSQL.InSentencia("ControlCaption", d_ControlCaption, "'"),
                                          GeneradorSQL.InSentencia("TypeControlID", d_TypeControlID, ""),
                                          GeneradorSQL.InSentencia("ControlStyleID", d_ControlStyleID, ""),
                                          GeneradorSQL.InSentencia("DataID", d_DataID, ""),
                                          GeneradorSQL.InSentencia("Width", d_Width, ""),
                                          GeneradorSQL.InSentencia("Format", d_Format, "'"),
                                          GeneradorSQL.InSentencia("Detailed", d_Detailed, ""),
                                          GeneradorSQL.InSentencia("OperationID", d_OperationID, ""),
                                          GeneradorSQL.InSentencia("Filter", d_Filter, "'")}
            ' FiltrosSql runs here, before ControlID can change, so it carries the committed ID: 0
            ' for a new control.
            Guardar(TablaBase, Sentencias, FiltrosSql, "And")
            ' A control that was never saved has ControlID 0, either from the parameterless
            ' constructor or from an empty cell read by Val, so its key is read back as the
            ' table's last ControlID after the write.
            If ControlID < 1 Then ControlID = TablaBase.UltimoID("ControlID")

            ' The committed values follow only after Guardar returns; if Guardar throws, the catch
            ' is reached first, so the stored values stay committed and RevertirDiseño can still
            ' restore them.
            PlacingOrder = d_PlacingOrder
            ControlCaption = d_ControlCaption
            TypeControlID = d_TypeControlID
            ControlStyleID = d_ControlStyleID
            DataID = d_DataID
            Width = d_Width
            Format = d_Format
            Detailed = d_Detailed
            OperationID = d_OperationID
            Filter = d_Filter
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppControl.GuardarDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Public so that a freshly loaded control can seed its d_ values and a cancelled edit can be
    ''' discarded; it also clears the deletion mark.
    ''' </summary>
    Public Sub RevertirDiseño()
        Try
            d_Eliminado = False
            d_PlacingOrder = PlacingOrder
            d_ControlCaption = ControlCaption
            d_TypeControlID = TypeControlID
            d_ControlStyleID = ControlStyleID
            d_DataID = DataID
            d_Width = Width
            d_Format = Format
            d_Detailed = Detailed
            d_OperationID = OperationID
            d_Filter = Filter
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppControl.RevertirDiseño", False, Nothing, False)
        End Try
    End Sub

#End Region

End Class
