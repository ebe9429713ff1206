Imports System.Reflection

Public Class xeObject
    ''' <summary>
    ''' Registro de la tabla base sobre el que se trabajara
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Registro As DataRow
    ''' <summary>
    ''' Tabla Base sobre la que se trabajara
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TablaBase As NucleoBaseDatos.TablaBase
    ''' <summary>
    ''' Filtro Sql para identificar Registro de la tabla base
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FiltroBase As String
    ''' <summary>
    ''' Campo llave de la tabla, usado para actualizar los datos sobre la misma
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CampoLlave As String
    ''' <summary>
    ''' Nombre de la tabla
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Tabla As String
    ''' <summary>
    ''' Tabla de trabajo sobre la cual se pueden ejecutar tareas
    ''' para actualizar el registro asociado a la tabla base.
    ''' </summary>
    ''' <remarks></remarks>
    Public TablaCompartida As DataTable
    ''' <summary>
    ''' Marca para determinar que el control esta siendo instanciado lo cual desabilitaria 
    ''' los disparar los ciclos de advertencia 
    ''' </summary>
    ''' <remarks></remarks>
    Public Naciendo As Boolean
    ''' <summary>
    ''' Inicializa un nuevo objeto XE y establece la tabla base
    ''' </summary>
    ''' <param name="sTabla">Nombre de la tabla con la cual trabajara el objeto</param>
    ''' <param name="sCampoLLave">Campo llave de la tabla, usado para identificar los registro de la tabla</param>
    ''' <param name="lID">Identificador del registro que debe ser cargado</param>
    ''' <remarks>Si lID = 0 se automatiza la creación de un nuevo registro en la
    ''' tabla base. Si lID > 0 se carga el registro existente en la tabla base y se
    ''' muestra en las propiedades del control pertinentes.</remarks>
    Public Sub New(sTabla As String, sCampoLLave As String, lID As Int64)
        Try
            Naciendo = True
            Dim dtRegistrosBase As DataTable

            Tabla = sTabla
            CampoLlave = sCampoLLave
            TablaBase = NucleoBaseDatos.TablaBase.s(sTabla)

            FiltroBase = NucleoBaseDatos.GeneradorSQL.InCondicion(CampoLlave, lID, "", "=")

            'Cargar la tabla base y validar que la tabla base de trabajo esta cargada
            dtRegistrosBase = TablaBase.CrearVista({FiltroBase}, "Or").Tabla
            If TablaCompartida Is Nothing Then
                CrearTablaCompartida(dtRegistrosBase)
            End If

            If dtRegistrosBase.Rows.Count > 0 Then
                Registro = dtRegistrosBase.Rows.Add(dtRegistrosBase.Rows(0).ItemArray)
            Else
                Registro = dtRegistrosBase.Rows.Add({})
            End If

            CargarRegistro()
            Naciendo = False
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeObject.New", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Guarda los cambios del registro en la tabla base
    ''' </summary>
    ''' <returns>Número de columnas afectadas/creadas en la tabla.</returns>
    ''' <remarks></remarks>
    Public Function Guardar(Optional bEstablecerID As Boolean = False) As Long
        Try
            Dim lstParSQL As New List(Of String), fldCampo As Reflection.PropertyInfo, lID As Int64

            'Crear la ListaParMetro para enviar a la sentecia SQL'
            For Each Campo As DataColumn In Registro.Table.Columns
                If Not bEstablecerID Then
                    If Campo.ColumnName = CampoLlave Then
                        Continue For
                    End If
                End If

                Dim valor As Object = Registro.Item(Campo.ColumnName)

                If IsDBNull(valor) Then
                    If Campo.AllowDBNull Then
                        lstParSQL.Add(NucleoBaseDatos.GeneradorSQL.InSentencia(Campo.ColumnName, "NULL", ""))
                    End If
                Else
                    If IsDate(valor) Then
                        lstParSQL.Add(NucleoBaseDatos.GeneradorSQL.InSentencia(Campo.ColumnName, Format(CDate(valor), "yyyy/MM/dd HH:mm:ss"), "'"))
                    Else
                        If Campo.DataType.ToString() = "System.Boolean" Then
                            If NucleoLANMELIN.Cadenas.LogicoValido(valor) Then valor = 1 Else valor = 0
                        End If

                        If Campo.DataType.ToString() = "System.DateTime" Then
                            If NucleoLANMELIN.Cadenas.FechaValido(valor).ToString().Contains(" 12:00:00 AM") Then valor = Format(valor, "yyyy-MM-dd") = 1
                        End If

                        If Campo.DataType.ToString() = "System.Int32" _
                            OrElse Campo.DataType.ToString() = "System.Int16" _
                            OrElse Campo.DataType.ToString() = "System.Single" _
                            OrElse Campo.DataType.ToString() = "System.Double" _
                        OrElse Campo.DataType.ToString() = "System.Boolean" Then
                            lstParSQL.Add(NucleoBaseDatos.GeneradorSQL.InSentencia(Campo.ColumnName, CStr(valor), ""))
                        End If
                        If Campo.DataType.ToString() = "System.String" _
                        OrElse Campo.DataType.ToString() = "System.DateTime" Then
                            lstParSQL.Add(NucleoBaseDatos.GeneradorSQL.InSentencia(Campo.ColumnName, CStr(valor), "'"))
                        End If
                    End If
                End If
            Next
            'Recuperar el ID de la propiedad y la llave'
            fldCampo = Me.GetType.GetProperty(CampoLlave)
            lID = Val(fldCampo.GetValue(Me, Nothing))

            'Si la llave es mayor a 0 actualiza el registro'
            If lID > 0 Then
                TablaBase.Actualizar(lstParSQL.ToArray(), {FiltroBase}, "Or")
            Else
                'Si la llave no es mayor a 0 Agrega el nuevo registro a la BaseDatos'
                TablaBase.Agregar(lstParSQL.ToArray())
                'Recupera el ultimo ID de la BaseDatos y lo establece a la 
                'propiedad determinada'
                lID = TablaBase.UltimoID(CampoLlave)
                fldCampo.SetValue(Me, lID, Nothing)
            End If

            Return lID
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeObject.Guardar", False, Nothing, False)
        End Try
    End Function
    ''' <summary>
    ''' Verifca si el registro existe en la Tabla Base
    ''' </summary>
    ''' <returns>Verdadero para determinar que el registro ha venido siendo cargado y 
    ''' posee el numero de identificador de la tabla</returns>
    ''' <remarks></remarks>
    Public Function Existe() As Boolean
        Try
            Dim fldCampo As Reflection.PropertyInfo

            'Recuperar la propiedad de la llave'
            fldCampo = Me.GetType.GetProperty(CampoLlave)

            If fldCampo.GetValue(Me, Nothing) = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Establece un valor a una propiedad del objeto xe
    ''' </summary>
    ''' <param name="sPropiedad">Nombre de la propiedad a la cual establecer el valor</param>
    ''' <param name="oValor">Valor a establecer</param>
    ''' <remarks>Si el registro no es cargado por el xeObject.New este no podra almacenar
    ''' los campos por CampoLlave = 0 o des-identificado</remarks>
    Public Sub EstablecerPropiedad(sPropiedad As String, oValor As Object)
        Try
            If Registro.Table.Columns.Contains(sPropiedad) Then
                If oValor Is Nothing Then
                    Registro(sPropiedad) = DBNull.Value
                Else
                    Registro(sPropiedad) = oValor
                End If
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeObject.EstablecerPropiedad", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Clona los datos de un objeto xe origen hacia un objeto xe destino
    ''' </summary>
    ''' <param name="xoObjetoXE">Referencia del objeto xe destino</param>
    ''' <remarks>Establece todos los datos iguales </remarks>
    Public Sub Clonar(ByRef xoObjetoXE As xeObject)
        Try
            Dim flPropiedades() As PropertyInfo, flPropiedadXE As PropertyInfo
            flPropiedades = Me.GetType.GetProperties
            For Each flPropiedad As PropertyInfo In flPropiedades
                flPropiedadXE = xoObjetoXE.GetType.GetProperty(flPropiedad.Name)
                flPropiedadXE.SetValue(
                    xoObjetoXE,
                    flPropiedad.GetValue(Me, Nothing),
                    Nothing)
            Next
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeObject.Clonar", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Crea una tabla compartida derivada de una tabla base de trabajo para establecer
    ''' tareas sobre la misma y poder ser usadas en controles sobre los mismos datos
    ''' </summary>
    ''' <param name="dtTablaBase">Tabla base sobre la cual se genera la tabla de trabajo</param>
    ''' <remarks>Solo se debe invocar una ves</remarks>
    Private Sub CrearTablaCompartida(dtTablaBase As DataTable)
        Try
            TablaCompartida = New DataTable With {.TableName = dtTablaBase.TableName}
            For Each dcColumnas As DataColumn In dtTablaBase.Columns
                Dim dcColumna As DataColumn, sTipoDato As String
                sTipoDato = IIf(dcColumnas.DataType.ToString() = "System.DateTime",
                                "System.String", dcColumnas.DataType.ToString())
                dcColumna = TablaCompartida.Columns.Add(dcColumnas.ColumnName, System.Type.GetType(sTipoDato))
                dcColumna.AllowDBNull = dcColumnas.AllowDBNull
            Next
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeObject.CrearTablaCompartida", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Carga los datos de una fila de la tabla base, a las propiedades del objeto
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarRegistro()
        Dim dpNombre As String = ""
        Try
            Dim drvFila As DataRow, oProp() As PropertyInfo
            drvFila = Registro
            oProp = Me.GetType.GetProperties()
            'Recorre las propiedades del objeto actual
            For Each Prop As Reflection.PropertyInfo In oProp
                Try
                    dpNombre = Prop.Name
                    If drvFila.Table.Columns.Contains(Prop.Name) Then
                        If IsDBNull(drvFila.Item(Prop.Name)) Then
                            Prop.SetValue(Me, Nothing, Nothing)
                        Else
                            Select Case Prop.PropertyType.Name
                                Case "String"
                                    Prop.SetValue(Me, drvFila.Item(Prop.Name).ToString(), Nothing)
                            End Select
                            Select Case Prop.PropertyType.Name
                                Case "Single"
                                    Prop.SetValue(Me, CSng(Val(drvFila.Item(Prop.Name).ToString())), Nothing)
                            End Select
                            Select Case Prop.PropertyType.Name
                                Case "Int32"
                                    Prop.SetValue(Me, CInt(Val(drvFila.Item(Prop.Name).ToString())), Nothing)
                            End Select
                            Select Case Prop.PropertyType.Name
                                Case "Int64"
                                    Prop.SetValue(Me, CLng(Val(drvFila.Item(Prop.Name).ToString())), Nothing)
                            End Select
                            Select Case Prop.PropertyType.Name
                                Case "Double"
                                    Prop.SetValue(Me, Val(drvFila.Item(Prop.Name).ToString()), Nothing)
                            End Select
                            Select Case Prop.PropertyType.Name
                                Case "Boolean"
                                    Prop.SetValue(Me, NucleoLANMELIN.Cadenas.LogicoValido(drvFila.Item(Prop.Name).ToString()), Nothing)
                            End Select
                            Select Case Prop.PropertyType.Name
                                Case "DateTime"
                                    Prop.SetValue(Me, NucleoLANMELIN.Cadenas.FechaValidoBD(drvFila.Item(Prop.Name)), Nothing)
                            End Select
                        End If
                    End If
                Catch ex As Exception
                    'Si una propiedad no carga, se ignora
                End Try
            Next
            drvFila = Nothing
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeObject.CargarRegistro", False, "Campo: " & dpNombre, False)
        End Try
    End Sub
End Class
