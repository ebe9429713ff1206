' Maps rows of the engModuleParameter table to objects and back, giving each module a keyed set of
' string settings. ParametrosModulo queries all rows of one module and wraps each one through the
' DataRow constructor and CargarRegistro. ParametroModulo and ParametroModuloValor then pick the
' first row with a matching ParameterKey. Guardar updates when ModuleParameterID is positive and
' inserts otherwise, and EstablecerParametro combines Existe, ParametroModulo and Guardar into an
' insert-or-update. All database access goes through one lazily created, shared TablaBase.
Option Explicit On
Option Strict Off
Imports System.Collections.Generic

Public Class xeEngModuleParameter

    Public Property ModuleParameterID As Int64
    Public Property ModuleID As Int64
    Public Property [Section] As String
    Public Property ParameterKey As String
    Public Property UserEditable As Boolean
    Public Property Hide As Boolean = False
    Public Property ParameterCaption As String
    Public Property Value As String
    Public Property Custom As Boolean
    Private Shared _TablaBase As NucleoBaseDatos.TablaBase
    ''' <summary>
    ''' Created on first read, then reused by every instance and every shared method.
    ''' </summary>
    Public Shared ReadOnly Property TablaBase As NucleoBaseDatos.TablaBase
        Get
            If IsNothing(_TablaBase) Then
                _TablaBase = NucleoBaseDatos.TablaBase.s("engModuleParameter")
            End If
            Return _TablaBase
        End Get
    End Property
    ''' <summary>
    ''' Errors are passed to ProcesarExcepcion rather than propagated, so a bad row can yield a
    ''' partly filled instance.
    ''' </summary>
    Public Sub New(ByVal drRegistro As DataRow)
        Try
            CargarRegistro(drRegistro)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.New", False, Nothing, False)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ModuleParameterID starts at 0, so the first Guardar on such an object inserts.
    ''' </summary>
    Public Sub New()


    End Sub

    ''' <summary>
    ''' String columns pass a single quote as the InSentencia delimiter, and numeric and Boolean
    ''' columns pass an empty one. The update condition matches only this record's
    ''' ModuleParameterID.
    ''' </summary>
    Public Sub Guardar()
        Try
            Dim Condicion As String() = {NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleParameterID", ModuleParameterID, "", "=")}
            Dim Campos As String() = {NucleoBaseDatos.GeneradorSQL.InSentencia("ModuleID", ModuleID, ""),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("Section", Section, "'"),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("ParameterKey", ParameterKey, "'"),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("UserEditable", UserEditable, ""),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("Hide", Hide, ""),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("ParameterCaption", ParameterCaption, "'"),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("Value", Value, "'"),
                                     NucleoBaseDatos.GeneradorSQL.InSentencia("Custom", Custom, "")}

            ' After an insert the new id is read back, so calling Guardar again on the same object
            ' updates instead of inserting a duplicate.
            If ModuleParameterID > 0 Then
                TablaBase.Actualizar(Campos, Condicion, "Or")
            Else
                TablaBase.Agregar(Campos)
                ModuleParameterID = TablaBase.UltimoID("ModuleParameterID")
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.Guardar", False, Nothing, False)
        Finally

        End Try

    End Sub

    Private Sub CargarRegistro(ByVal drRegistro As DataRow)
        Try
            Dim dr As DataRow = drRegistro

            ' Val turns empty or non-numeric text into 0, so a row read with an unusable id would
            ' be inserted on the next Guardar.
            Me.ModuleParameterID = Val(dr.Item("ModuleParameterID").ToString)
            Me.ModuleID = Val(dr.Item("ModuleID").ToString)
            Me.Section = dr.Item("Section").ToString
            Me.ParameterKey = dr.Item("ParameterKey").ToString
            ' CBool accepts text such as "True" or "1". Text it cannot convert throws into the
            ' Catch, leaving the properties after it unset.
            Me.UserEditable = CBool(dr.Item("UserEditable").ToString)
            Me.Hide = CBool(dr.Item("Hide").ToString)
            Me.ParameterCaption = dr.Item("ParameterCaption").ToString
            Me.Value = dr.Item("Value").ToString
            ' Custom is read numerically: any nonzero value is True, and empty text gives 0 and so
            ' False.
            Me.Custom = Val(dr.Item("Custom").ToString) <> 0
            dr = Nothing
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.CargarRegistro", False, Nothing, False)
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Both conditions must hold, joined with And.
    ''' </summary>
    Public Shared Function Existe(lModuleID As Long, sParameterKey As String) As Boolean
        Try
            Dim Condicion As String() = {
                NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", lModuleID, "", "="),
                NucleoBaseDatos.GeneradorSQL.InCondicion("ParameterKey", sParameterKey, "'", "=")
            }
            Return TablaBase.CrearVista(Condicion, "And").Tabla.Rows.Count > 0
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.Existe", False, Nothing, False)
        Finally

        End Try


    End Function
    ''' <summary>
    ''' Builds one instance per matching row; a module with no rows gives an empty list.
    ''' </summary>
    Public Shared Function ParametrosModulo(lModuleID As Long) As List(Of xeEngModuleParameter)
        Try
            Dim Condicion As String() = {NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", lModuleID, "", "=")}
            Dim Tabla As DataTable = TablaBase.CrearVista(Condicion, "Or").Tabla
            Dim Parametros As New List(Of xeEngModuleParameter)

            For Each Fila As DataRow In Tabla.Rows
                Parametros.Add(New xeEngModuleParameter(Fila))
            Next

            Return Parametros

        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.ParametrosModulo", False, Nothing, False)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Re-queries the whole module on each call and returns the first exact ParameterKey match, or
    ''' Nothing.
    ''' </summary>
    Public Shared Function ParametroModulo(lModuleID As Long, sParameterKey As String) As xeEngModuleParameter
        Try
            For Each p As xeEngModuleParameter In ParametrosModulo(lModuleID)
                If p.ParameterKey = sParameterKey Then
                    Return p
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.ParametroModulo", False, Nothing, False)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Nothing means the key is absent, while an empty string means the key exists with an empty or
    ''' null Value.
    ''' </summary>
    Public Shared Function ParametroModuloValor(lModuleID As Long, sParameterKey As String) As String
        Try

            For Each p As xeEngModuleParameter In ParametrosModulo(lModuleID)
                If p.ParameterKey = sParameterKey Then
                    Return p.Value
                End If
            Next
            Return Nothing

        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.ParametroModuloValor", False, Nothing, False)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Only the five arguments are assigned, so a new record keeps UserEditable, Hide and Custom
    ''' False, while an existing one keeps its loaded values. Guardar then inserts for the new
    ''' object (id 0) and updates for the loaded one.
    ''' </summary>
    Public Shared Sub EstablecerParametro(lModuleID As Long, sSection As String, sParameterKey As String,
                                   sParameterCaption As String, sValue As String)
        Try
            Dim p As xeEngModuleParameter
            If Not Existe(lModuleID, sParameterKey) Then
                p = New xeEngModuleParameter
                With p
                    .ModuleID = lModuleID
                    .Section = sSection
                    .ParameterKey = sParameterKey
                    .ParameterCaption = sParameterCaption
                    .Value = sValue
                End With
            Else
                p = ParametroModulo(lModuleID, sParameterKey)
                With p
                    .ModuleID = lModuleID
                    .Section = sSection
                    .ParameterKey = sParameterKey
                    .ParameterCaption = sParameterCaption
                    .Value = sValue
                End With
            End If
            p.Guardar()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeEngModuleParameter.EstablecerParametro", False, Nothing, False)
        Finally

        End Try


    End Sub
End Class
