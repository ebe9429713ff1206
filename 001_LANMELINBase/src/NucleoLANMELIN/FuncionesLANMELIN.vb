' Turns report templates from the Reportes folder under DirectorioLANMELIN() into per-user HTML
' files, spells peso amounts out in Spanish words, and wraps common reads and writes on
' application tables. Database work goes through TablaBase.s(table), with conditions and
' assignments built as strings by GeneradorSQL and joined by an operator string such as "AND" or
' "Or". Several methods read shared application state: xeClsMain.IDModulo selects the module row,
' and rtApplication.Aplicacion supplies controls, data tables and the connected main object.
' ImprimirReporteHTML only opens the per-user file, so CrearReporteHTML must already have produced
' it for the same template. Most methods catch any exception, pass it to ProcesarExcepcion and
' return an empty or false result instead of throwing.
Imports System.Text
Namespace NucleoLANMELIN
    ''' <summary>
    ''' The class keeps no fields, so each call depends only on its arguments, the database and the
    ''' shared application objects it reads.
    ''' </summary>
    Public Class FuncionesLANMELIN


        ''' <summary>
        ''' Returns the full path of the generated file, or "" when the template is missing or any
        ''' later step fails.
        ''' </summary>
        Public Function CrearReporteHTML(sArchivo As String) As String
            Try
                Dim sArchivoOrigen As String
                ' Templates are always looked up by file name under the Reportes folder, so
                ' sArchivo is a name relative to that folder, not a full path.
                sArchivoOrigen = IO.Path.Combine(DirectorioLANMELIN(), "Reportes", sArchivo)
                If Not IO.File.Exists(sArchivoOrigen) Then
                    Throw New Exception("No existe " & sArchivo)
                End If
                ' The raw template text passes through NucleoDatos.GenerarDocumento, and that
                ' result is what gets written. The template file itself is never modified.
                Dim sContenido As String = Cadenas.DesdeArchivo(sArchivoOrigen)
                sContenido = NucleoDatos.GenerarDocumento(sContenido)
                ' The output sits beside the template and is named <name>_<user>_tmp<ext>. For
                ' example, "Ventas.html" becomes "Ventas_<user>_tmp.html", so each Windows user
                ' gets a separate output file that later runs overwrite.
                Dim sFichero As String = IO.Path.GetFileNameWithoutExtension(sArchivoOrigen) & "_" & Environment.UserName & "_tmp"
                Dim sRuta As String = IO.Path.GetDirectoryName(sArchivoOrigen)
                Dim extension As String = IO.Path.GetExtension(sArchivoOrigen)


                Dim sArchivoResultado As String = IO.Path.Combine(sRuta, sFichero & extension)

                Dim tblWebProperties As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tblWebProperties = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("engDrlWebProperties")
                ' WebURL is updated only when an engDrlWebProperties row for the current module
                ' already exists. No row is ever inserted, so a module without one still gets the
                ' file but no stored URL.
                If tblWebProperties.CrearVista(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(xeClsMain.IDModulo), "", "=")}, "Or").Tabla.Rows.Count > 0 Then
                    tblWebProperties.Actualizar(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("WebURL", sArchivoResultado, "'")}, New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(xeClsMain.IDModulo), "", "=")}, "Or")
                End If

                ' The False argument truncates any earlier output. Encoding.Default writes with
                ' the system's default code page rather than UTF-8.
                Dim sw As New IO.StreamWriter(sArchivoResultado, False, Encoding.Default)
                sw.WriteLine(sContenido)
                sw.Flush()
                sw.Close()
                Return sArchivoResultado
            Catch ex As Exception
                ' Setting the result before ProcesarExcepcion ensures the caller receives ""
                ' whatever that handler does.
                CrearReporteHTML = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.CrearReporteHTML", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Merges several templates into one page named &lt;sNombre&gt;_&lt;user&gt;_tmp.html in
        ''' the Reportes folder. The page is linked to &lt;sNombre&gt;.css when that file exists.
        ''' Returns the page path, or "" on failure.
        ''' </summary>
        Public Function UnirReportes(ByVal sNombre As String, ParamArray aArchivos() As String) As String
            Dim sArchivoResultado As String

            ''Archivo resultado
            sArchivoResultado = IO.Path.Combine(DirectorioLANMELIN(), "Reportes", sNombre & "_" & Environment.UserName & "_tmp.html")

            'abrimos archivo para escritura
            Dim sw As New IO.StreamWriter(sArchivoResultado, False, Encoding.Default)
            ' The writer is opened before the Try so the Finally block can always flush and close
            ' it. A template missing partway through leaves a partly written page while the method
            ' returns "".
            Try
                Dim sCss As String
                ' The line breaks and indentation inside this literal become part of the link tag.
                ' HTML treats them as ordinary whitespace between attributes.
                sCss = String.Format("<link rel=""stylesheet"" 
                                                    type=""text/css"" 
                                                    href=""{0}""/>", IO.Path.Combine(DirectorioLANMELIN(), "Reportes", sNombre & ".css"))
                'aceptamos el reporte sólo si existe los archivos
                sw.WriteLine("<html>
                                <head>
                                <title>" & sNombre & "</title>")
                ' The stylesheet link is written only if the .css file is present, so a report
                ' without its own stylesheet still renders.
                If IO.File.Exists(IO.Path.Combine(DirectorioLANMELIN, "Reportes", sNombre & ".css")) Then
                    sw.WriteLine(sCss)
                End If
                sw.WriteLine("</head>")
                'body del archivo
                For Each sArchivo In aArchivos
                    Dim sArchivoOrigen As String
                    sArchivoOrigen = IO.Path.Combine(DirectorioLANMELIN(), "Reportes", sArchivo)
                    If Not IO.File.Exists(sArchivoOrigen) Then
                        Throw New Exception("No existe " & sArchivo)
                    End If
                    Dim sContenido As String = Cadenas.DesdeArchivo(sArchivoOrigen)
                    ' Only the "InnerText" group of the body pattern is kept, so each template's
                    ' own html, head and body tags are dropped before its content goes through
                    ' GenerarDocumento.
                    Dim myRegex As New Text.RegularExpressions.Regex(NucleoDatos.PatronNodo("body"))
                    sw.WriteLine(NucleoDatos.GenerarDocumento(myRegex.Match(sContenido).Groups("InnerText").Value))
                Next
                sw.WriteLine("</body>")
                sw.WriteLine("</html>")

                Dim tblWebProperties As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tblWebProperties = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("engDrlWebProperties")
                ' Same rule as in CrearReporteHTML: WebURL for the current module changes only
                ' when its row already exists.
                If tblWebProperties.CrearVista(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(xeClsMain.IDModulo), "", "=")}, "Or").Tabla.Rows.Count > 0 Then
                    tblWebProperties.Actualizar(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("WebURL", sArchivoResultado, "'")}, New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(xeClsMain.IDModulo), "", "=")}, "Or")
                End If
                UnirReportes = sArchivoResultado

            Catch ex As Exception
                UnirReportes = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.CrearReporteHTML", False, Nothing, False)
            Finally
                'cerrar objetos
                sw.Flush()
                ' Close runs on both success and failure, releasing the file so a later call can
                ' overwrite it.
                sw.Close()
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the same per-user temporary path that CrearReporteHTML writes and opens it in a
        ''' modal print dialog. Only the source template's existence is checked, so the file shown
        ''' is whatever the last CrearReporteHTML call for this template produced.
        ''' </summary>
        Public Function ImprimirReporteHTML(sArchivo As String) As Boolean
            Try
                Dim sArchivoOrigen As String
                sArchivoOrigen = IO.Path.Combine(DirectorioLANMELIN(), "Reportes", sArchivo)
                If Not IO.File.Exists(sArchivoOrigen) Then
                    Throw New Exception("No existe " & sArchivo)
                End If
                Dim sFichero As String = IO.Path.GetFileNameWithoutExtension(sArchivoOrigen) & "_" & Environment.UserName & "_tmp"
                Dim sRuta As String = IO.Path.GetDirectoryName(sArchivoOrigen)
                Dim extension As String = IO.Path.GetExtension(sArchivoOrigen)


                Dim sArchivoResultado As String = IO.Path.Combine(sRuta, sFichero & extension)

                ' ShowDialog blocks until the user closes the form, so True is returned only after
                ' printing or cancelling.
                Dim dlg As New frmImprimirHTML
                dlg.Url = sArchivoResultado
                dlg.ShowDialog()
                Return True
            Catch ex As Exception
                ImprimirReporteHTML = False
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ImprimirReporteHTML", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Spells a numeric amount in Spanish as "&lt;words&gt; pesos NN/100 m.n" in upper case, or
        ''' returns "#Error" if anything throws. For example, "1234.5" gives "MIL DOSCIENTOS TREINTA
        ''' Y CUATRO PESOS 50/100 M.N".
        ''' </summary>
        Public Function ImporteLetras(sCifra As String) As String
            Try
                Const sFormato As String = "{0}pesos {1}/100 m.n"
                ' Val reads the number and Format rounds it to two decimals with group separators,
                ' e.g. 1234.5 becomes "1,234.50". The splits below rely on the current culture
                ' producing "," for groups and "." for decimals.
                Dim sFormateada As String = Format(Val(sCifra), "###,###,###0.00")
                Dim aPartidas() As String = Split(sFormateada, ".")
                Dim sEntero As String = aPartidas(0)
                Dim sFraccion As String = aPartidas(1)
                Dim bloques() As String
                ' "1,234" splits into the groups {"1", "234"}, ordered from the most significant
                ' group down.
                bloques = Split(sEntero, ",")
                Dim sResultado As New StringBuilder
                Dim aBloques As New List(Of String)
                For Each bloque In bloques
                    ' Each group is padded to three digits and inserted at the front, which
                    ' reverses the order: {"234", "001"}. Index 0 is then units, 1 thousands, 2
                    ' millions and 3 thousands of millions.
                    aBloques.Insert(0, Format(Val(bloque), "000"))
                Next
                Dim iIndice As Integer = 0
                ' Groups are converted from least to most significant, and each result is
                ' prepended. Index 0 "234" gives "doscientos treinta y cuatro ", then index 1
                ' "001" gives "mil ", so the text reads "mil doscientos treinta y cuatro ".
                For Each be In aBloques
                    sResultado.Insert(0, ConvertirBloque(be, iIndice))
                    iIndice += 1
                Next
                ' An amount below 1, such as 0.75, yields only "000" groups that convert to no
                ' words, so "cero " is added. The result is "CERO PESOS 75/100 M.N".
                If Val(sCifra) < 1 Then sResultado.Insert(0, "cero ")

                'El resultado final depende del formato elegido
                ImporteLetras = UCase(String.Format(sFormato, sResultado.ToString, sFraccion))

            Catch
                ImporteLetras = "#Error"
            End Try
        End Function

        ''' <summary>
        ''' Saves the value of each application control as an engModuleParameter row in section
        ''' "AccesoFacil". It updates the row when one exists and inserts it otherwise. Returns
        ''' True, or the result of ProcesarExcepcion on failure.
        ''' </summary>
        Public Function EstablecerParametrosAC() As Boolean
            Try
                For Each oAC As rtAppControl In rtApplication.Aplicacion.Controles
                    ' The module check runs inside the loop, so with no controls the method
                    ' returns True without requiring a ModuleID.
                    If xeClsMain.IDModulo < 1 Then
                        Throw New Exception("Debe establecer el ModuleID de la aplicación desde los parametros.")
                    End If
                    Dim tModuleParameter As LANMELIN.Base.NucleoBaseDatos.TablaBase
                    tModuleParameter = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("engModuleParameter")
                    ' A row is identified by the module and the key "AF" plus the control caption.
                    ' For example, a control captioned "Cliente" uses key "AFCliente", so two
                    ' controls with the same caption write to the same row.
                    Dim aCondiciones() As String = New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(xeClsMain.IDModulo), "", "="), _
                        LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ParameterKey", "AF" & oAC.ControlCaption, "'", "=")}
                    Dim aSentencias() As String = New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ModuleID", CStr(xeClsMain.IDModulo), ""), _
                        LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("Section", "AccesoFacil", "'"), _
                        LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ParameterKey", "AF" & oAC.ControlCaption, "'"), _
                        LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ParameterCaption", oAC.ControlCaption, "'"), _
                        LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("Value", oAC.Valor, "'")}
                    ' The same assignment list serves both paths, so an existing row has its
                    ' ModuleID, Section and key rewritten to the values it already matched on.
                    If tModuleParameter.CrearVista(aCondiciones, "AND").Tabla.Rows.Count > 0 Then
                        tModuleParameter.Actualizar(aSentencias, aCondiciones, "AND")
                    Else
                        tModuleParameter.Agregar(aSentencias)
                    End If
                Next
                Return True
            Catch ex As Exception
                EstablecerParametrosAC = False
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.EstablecerParametrosAC", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Forces the application data table with the given numeric ID to reload. On success no
        ''' Return is reached, so the caller receives Nothing.
        ''' </summary>
        Public Function RecargarDatos(lDataID As String) As String
            Try
                ' Val turns the string argument into the ID, and text that is not numeric reads as
                ' 0.
                rtApplication.Aplicacion.TablaDatosID(Val(lDataID)).ObtenerTabla(True)

            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.RecargarDatos", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Sets one field on the rows matched by one or more key fields. Keys and values are
        ''' parallel "|"-separated lists, e.g. "EmpresaID|Folio" with "3|A12", and the conditions
        ''' are joined by sOperador.
        ''' </summary>
        Public Function ActualizarRegistro(sTabla As String, sCampoID As String, sID As String, sCampo As String, sValor As String, Optional sOperador As String = "AND") As Boolean
            Try
                Dim tTabla As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tTabla = LANMELIN.Base.NucleoBaseDatos.TablaBase.s(sTabla)
                ' Split keeps empty entries, so "1||2" counts as three values. The length check
                ' below rejects any list whose count differs from the field list.
                Dim aCampos() As String = Split(sCampoID, "|")
                Dim aValores() As String = Split(sID, "|")
                If aCampos.Length <> aValores.Length Then
                    Throw New Exception("Los filtros son incoherentes")
                End If
                Dim aCondiciones As New List(Of String)
                Dim iIndice As Long = 0
                For Each sCampoIDx In aCampos
                    ' Each condition uses the column's context from the current connection rather
                    ' than a fixed quote, so text and numeric keys are written correctly without
                    ' the caller choosing.
                    aCondiciones.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion(sCampoIDx, aValores(CInt(iIndice)), LANMELIN.Base.NucleoBaseDatos.BaseDatos.ConexionActual.ObtenerContextoCampo(sTabla, sCampoIDx), "="))
                    iIndice += 1
                Next
                Dim sActualizar As String
                sActualizar = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia(sCampo, sValor, LANMELIN.Base.NucleoBaseDatos.BaseDatos.ConexionActual.ObtenerContextoCampo(sTabla, sCampo))

                ' A single assignment is applied to every row the combined conditions match. With
                ' sOperador "OR" this can touch rows that match only one key.
                tTabla.Actualizar({sActualizar}, aCondiciones.ToArray, sOperador)

                Return True
            Catch ex As Exception
                ActualizarRegistro = False
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ActualizarRegistro", False, Nothing, False)
            End Try
        End Function


        ''' <summary>
        ''' Opens document lID through a late-bound COM object created from "Document.clsMain". The
        ''' object shares the engine library of the main object the application is already connected
        ''' to.
        ''' </summary>
        Public Function AbrirDocumentoXE(lID As Integer) As Boolean
            Try
                Dim oClsMain As Object
                ' The object is created before the connection check, so the COM class must be
                ' registered even when the call will fail for lack of a main object.
                oClsMain = CreateObject("Document.clsMain")
                If rtApplication.Aplicacion.ObjetoClsMain Is Nothing Then
                    Throw New Exception("No se conecto con una instancia de XEngine")
                Else
                    ' Assigning XEngineLib makes the new object work against the running engine
                    ' instead of starting its own session.
                    oClsMain.XEngineLib = rtApplication.Aplicacion.ObjetoClsMain.XEngineLib
                    oClsMain.OpenForm(lID, 1, True)
                End If
                Return True
            Catch ex As Exception
                AbrirDocumentoXE = False
                ProcesarExcepcion(ex, "FuncionesLANMELIN.AbrirDocumentoXE", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Shows sMensaje in a message box and then returns False even on success. A caller can use
        ''' it where a False result should follow the notice.
        ''' </summary>
        Public Function Mensaje(sMensaje As String) As Boolean
            Try
                MsgBox(sMensaje)
                Return False
            Catch ex As Exception
                Mensaje = False
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.Mensaje", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Delegates sending to the document looked up by ID, passing the user through. True means
        ''' the call completed without throwing.
        ''' </summary>
        Public Function EnviarCorreoCFDI(lDocumentID As Long, lUserID As Long) As Boolean
            Try
                xeDocDocument.DocumentoID(lDocumentID).EnviarCFDi(lUserID)
                Return True
            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.EnviarCorreoCFDI", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Copies document lDocumentID into a new document with the given module, document type and
        ''' recipient. The copy is saved with GuardarDocumento, and the save result is returned as a
        ''' Long.
        ''' </summary>
        Public Function CopiarDocumento(lDocumentID As Long, lModuleID As Long, lDocumentTypeID As Long, lDocRecipientID As Long) As Long
            'Creamos el primero
            Dim sDocumento As String
            Try
                Dim oDato As New xeDocDocument(lDocumentID)
                'creamos un nuevo el documento del mismo tipo
                Dim oDatoNuevo As xeDocDocument
                ' Copiar(False) makes the copy, and the three properties set next override
                ' whatever module, type and recipient it inherited from the source.
                oDatoNuevo = oDato.Copiar(False)
                oDatoNuevo.ModuleID = lModuleID
                oDatoNuevo.DocumentTypeID = lDocumentTypeID
                oDatoNuevo.DocRecipientID = lDocRecipientID
                'guardamos la información
                sDocumento = oDatoNuevo.GuardarDocumento()
                ' CLng throws if the save result is not numeric, and that exception ends in the
                ' Catch below.
                Return CLng(sDocumento)
            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.CopiarDocumento", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Like CopiarDocumento, but it loads the source through DocumentoID and saves with
        ''' Guardar(False) instead of GuardarDocumento.
        ''' </summary>
        Public Function CopiarDocumentoEncabezado(lDocumentID As Long, lModuleID As Long, lDocumentTypeID As Long, lDocRecipientID As Long) As Long
            'Creamos el primero
            Dim sDocumento As String
            Try
                Dim oDato As xeDocDocument
                oDato = xeDocDocument.DocumentoID(lDocumentID)
                'creamos un nuevo el documento del mismo tipo
                Dim oDatoNuevo As xeDocDocument
                oDatoNuevo = oDato.Copiar(False)
                oDatoNuevo.ModuleID = lModuleID
                oDatoNuevo.DocumentTypeID = lDocumentTypeID
                oDatoNuevo.DocRecipientID = lDocRecipientID
                'guardamos la información
                sDocumento = oDatoNuevo.Guardar(False)
                ' The value Guardar returns is converted to Long, so it must be numeric text.
                Return CLng(sDocumento)
            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.CopiarDocumentoEncabezado", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Copies one item into document lDocumentID and returns the new DocumentItemID. The copy's
        ''' Quantity is always overwritten with dCantidad, so omitting it leaves the new item with
        ''' quantity 0.
        ''' </summary>
        Public Function CopiarDocumentoPartida(lDocumentItemID As Long, lDocumentID As Long, Optional dCantidad As Double = 0) As Long
            Try
                Dim oDatoPartida As New xeDocDocumentItem(lDocumentItemID)
                Dim oDocumento As xeDocDocument
                oDocumento = xeDocDocument.DocumentoID(lDocumentID)
                'lo copiamos a otro documento
                Dim oPartidaNueva As xeDocDocumentItem = oDatoPartida.Copiar(lDocumentID)
                'actualizamos la cantidad de la partida
                oPartidaNueva.Quantity = dCantidad
                'Guardamos la partida y actualizamos el documento
                oPartidaNueva.GuardarPartida()
                ' The target document is saved after the item so the document is stored again once
                ' the new item has been saved.
                oDocumento.GuardarDocumento()
                Return oPartidaNueva.DocumentItemID
            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.CopiarDocumentoPartida", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Writes orgProductKardex movements for a document item, using the StockAffectation
        ''' parameter of the item's module to decide sign and columns. Returns the last
        ''' StockTransactionID, 0 when the item is not found or the module's impact is 0, or the
        ''' ProcesarExcepcion result on failure. The function is declared without a type, so it
        ''' returns Object.
        ''' </summary>
        Public Function CrearKardexDocumentItem(lDocumentItemID As Long, lDepotID As Long)
            Try
                Dim tKardex As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tKardex = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("orgProductKardex")
                Dim tItem As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tItem = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("docDocumentItem")
                'obtenemos todos los bloques de partidas
                Dim aMovimientoi As New List(Of String)
                Dim dtMovimientos As DataTable
                ' The item is read by its ID, so this loop normally runs once, for that single
                ' row.
                dtMovimientos = tItem.CrearVista(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DocumentItemID", CStr(lDocumentItemID), "", "=")}, "Or").Tabla
                For Each drPartida As DataRow In dtMovimientos.Rows
                    Dim tProduct As LANMELIN.Base.NucleoBaseDatos.TablaBase
                    tProduct = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("orgProduct")


                    Dim lProductID As Long = Val(drPartida.Item("ProductID").ToString)
                    Dim lDocumentID As Long = Val(drPartida.Item("DocumentID").ToString)


                    Dim tDocument As LANMELIN.Base.NucleoBaseDatos.TablaBase
                    tDocument = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("docDocument")
                    Dim lModuleID As Long
                    ' The module comes from the item's parent document. If it cannot be read as a
                    ' number it becomes 0, and the stock-impact step below is skipped.
                    lModuleID = Val(tDocument.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DocumentID", CStr(lDocumentID), "", "=")}, "ModuleID", "OR"))
                    Dim dCantidad As Double = Val(drPartida.Item("Quantity").ToString)
                    Dim sUnit As String = drPartida.Item("Unit").ToString

                    Dim iUnidad As Unidades = Unidades.Ninguna
                    Dim oProduct As xeOrgProduct
                    oProduct = New xeOrgProduct(lProductID)
                    'comparamos la unidad de la partida con la del producto
                    If sUnit <> oProduct.Unit Then
                    End If
                    If lModuleID > 0 Then

                        Dim tModuleParameter As LANMELIN.Base.NucleoBaseDatos.TablaBase
                        tModuleParameter = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("engModuleParameter")
                        Dim iImpacto As Integer
                        ' The module parameter StockAffectation is read as an integer. Its sign
                        ' picks the direction of the movement and its absolute value picks which
                        ' columns are affected.
                        iImpacto = Val(tModuleParameter.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(lModuleID), "", "="), _
                            LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ParameterKey", "StockAffectation", "'", "=")}, "Value", "AND"))

                        'Si es negativo revertimos los signos
                        If iImpacto < 0 Then
                            ' For example, StockAffectation -1 on an item of quantity 5 records
                            ' Quantity -5.
                            dCantidad = -dCantidad
                        End If

                        '0 = no afecta
                        '1 = incremento/decremento en cantidad
                        '2 = incremento/decremento en pendientes de entrega/pendientes de cobro --> Aumento / Disminución
                        '3 = Incrementos tanto en cantidad como en pendientes de entrega/pendientes de cobro --> Reflejado directamente en el inventario
                        If iImpacto = 0 Then
                            ' An impact of 0 returns at once, before anything is inserted.
                            Return 0
                        End If
                        ' With impact 3 and quantity 5, Quantity gets 5 and QuantityToBeDelivered
                        ' gets -5, moving stock from pending into actual. Values above 3 add
                        ' neither column.
                        Select Case Math.Abs(iImpacto)
                            Case 1
                                aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("Quantity", CStr(dCantidad), ""))
                            Case 2
                                aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuantityToBeDelivered", CStr(dCantidad), ""))
                            Case 3
                                aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("Quantity", CStr(dCantidad), ""))
                                aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuantityToBeDelivered", CStr(-dCantidad), ""))
                        End Select

                    End If

                    'Lo agregamos independientemente al acumulado
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("DateTransaction", Format(Now, "yyyy/MM/dd"), "'"))
                    ' These columns are added whether or not a module was found, so an item
                    ' without a module still gets a kardex row with no quantity column.
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("DepotID", CStr(lDepotID), ""))
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ProductID", CStr(lProductID), ""))
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("DocumentID", CStr(Val(drPartida.Item("DocumentID").ToString)), ""))
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("DocumentItemID", CStr(Val(drPartida.Item("DocumentItemID").ToString)), ""))
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("AmountPrice", CStr(Val(drPartida.Item("UnitPrice").ToString)), ""))
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("Cancelled", "0", ""))
                    'Registramos el ProductImportID 
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ProductImportID", CStr(Val(drPartida.Item("ProductImportID").ToString)), ""))

                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("DepotValue", "0", ""))
                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("DepotValueAverage", "0", ""))

                    aMovimientoi.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuantityImport", "0", ""))


                    ' One orgProductKardex row is inserted per item row, and DepotValue,
                    ' DepotValueAverage and QuantityImport are always stored as 0.
                    tKardex.Agregar(aMovimientoi.ToArray)

                Next
                ' With no matching item the method returns 0. Otherwise it returns UltimoID for
                ' StockTransactionID.
                If dtMovimientos.Rows.Count = 0 Then
                    Return 0
                Else
                    Return tKardex.UltimoID("StockTransactionID")
                End If
            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.CrearKardexDocumentItem", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Sets one column of the docDocumentExt row whose IDExtra equals the document ID, creating
        ''' the row when none exists. It is declared without a type and returns Nothing on success.
        ''' </summary>
        Public Function EstablecerDocDocumentExt(lDocumentID As Long, sCampo As String, sValor As String)
            Try
                Dim tExt As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tExt = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("docDocumentExt")

                ' A column name that docDocumentExt lacks is ignored without error, so a
                ' misspelled sCampo just leaves the data unchanged.
                If LANMELIN.Base.NucleoBaseDatos.BaseDatos.ConexionActual.ColumnaTablaExiste("docDocumentExt", sCampo) Then
                    Dim sActualizar As String
                    sActualizar = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia(sCampo, sValor, LANMELIN.Base.NucleoBaseDatos.BaseDatos.ConexionActual.ObtenerContextoCampo("docDocumentExt", sCampo))


                    Dim sCondicion As String = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("IDExtra", CStr(lDocumentID), "", "=")

                    ' The existing-row check decides between update and insert, so each document
                    ' keeps at most one extension row created by this method.
                    Dim dtExt As DataTable = tExt.CrearVista({sCondicion}, "Or").Tabla
                    If dtExt.Rows.Count > 0 Then
                        tExt.Actualizar({sActualizar}, {sCondicion}, "Or")
                    Else
                        tExt.Agregar({sActualizar, LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("IDExtra", CStr(lDocumentID), "")})
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Return ProcesarExcepcion(ex, "FuncionesLANMELIN.CrearKardexDocumentItem", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns column aCampo from the row of sTabla where sCampoFiltro equals sValorFiltro. The
        ''' filter value is quoted according to the column's context, and "" is returned on failure.
        ''' </summary>
        Public Function BuscarValorBD(sTabla As String, sCampoFiltro As String, sValorFiltro As String, aCampo As String) As String
            Try
                Dim tTabla As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tTabla = LANMELIN.Base.NucleoBaseDatos.TablaBase.s(sTabla)
                Dim sCondicion As String = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion(sCampoFiltro, sValorFiltro, LANMELIN.Base.NucleoBaseDatos.BaseDatos.ConexionActual.ObtenerContextoCampo(sTabla, sCampoFiltro), "=")
                ' Buscar returns one value, so when several rows match, which one is used is
                ' decided by Buscar.
                Return tTabla.Buscar({sCondicion}, aCampo, "OR")
            Catch ex As Exception
                BuscarValorBD = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.BuscarValorBD", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Computes the next folio for a prefix: the highest numeric suffix among non-deleted rows
        ''' plus one, formatted with sFormato. For example, prefix "FA" and format "0000" over
        ''' "FA0007" and "FA0012" give "FA0013", and no matching rows give "FA0001".
        ''' </summary>
        Public Function ObtenerFolioPrefijoFormato(sTabla As String, sCampo As String, sPrefijo As String, sFormato As String) As String
            Try
                Dim tTabla As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tTabla = LANMELIN.Base.NucleoBaseDatos.TablaBase.s(sTabla)
                ' Which rows match the prefix depends on the pattern InCondicionLike builds, and
                ' the DeletedOn condition drops soft-deleted rows.
                Dim sCondicionLike As String = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicionLike(sCampo, sPrefijo)
                Dim sCondicionNull As String = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DeletedOn", "Null", "", " is ")

                Dim dtFolios As DataTable
                dtFolios = tTabla.CrearVista(New String() {sCondicionLike, sCondicionNull}, "And").Tabla
                Dim lUltimo As Long = 0
                For Each drDatos As DataRow In dtFolios.Rows
                    Dim lDato As Long = 0
                    Dim sValor As String = drDatos.Item(sCampo).ToString
                    ' A value no longer than the prefix, such as "FA" alone, counts as 0. Right
                    ' keeps the characters after the prefix length, and Val reads their leading
                    ' digits, so "FA12B" counts as 12.
                    If sValor.Length > sPrefijo.Length Then
                        sValor = Right(sValor, sValor.Length - sPrefijo.Length)
                        lDato = Val(sValor)
                    End If
                    If lDato > lUltimo Then lUltimo = lDato
                Next
                ' Nothing is reserved, so the returned folio is taken only once a row using it is
                ' saved.
                lUltimo += 1
                ObtenerFolioPrefijoFormato = sPrefijo & Format(lUltimo, sFormato)

            Catch ex As Exception
                ObtenerFolioPrefijoFormato = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.BuscarValorBD", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns the next document folio as text: the highest numeric Folio among non-deleted
        ''' documents of the type, plus one. Recipient and module narrow the search only when
        ''' greater than 0.
        ''' </summary>
        Public Function ObtenerFolioDocumento(lDocumentTypeID As Long, Optional lDocRecipientID As Long = 0, Optional lModuleID As Long = 0) As String
            Try
                Dim tDocument As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tDocument = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("docDocument")


                Dim aCondiciones As New List(Of String)
                aCondiciones.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DocumentTypeID", CStr(lDocumentTypeID), "", "="))
                aCondiciones.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DeletedOn", "null", "", " is "))
                If lDocRecipientID > 0 Then
                    aCondiciones.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DocRecipientID", CStr(lDocRecipientID), "", "="))
                End If
                If lModuleID > 0 Then
                    aCondiciones.Add(LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ModuleID", CStr(lModuleID), "", "="))
                End If
                Dim dtFolios As DataTable
                dtFolios = tDocument.CrearVista(aCondiciones.ToArray, "And").Tabla
                Dim lUltimo As Long = 0
                For Each drDatos As DataRow In dtFolios.Rows
                    Dim sValor As String = drDatos.Item("Folio").ToString
                    ' Val reads leading digits only, so folios "7", "10" and "A3" count as 7, 10
                    ' and 0, and the result is "11".
                    If Val(sValor) > lUltimo Then
                        lUltimo = Val(sValor)
                    End If
                Next
                ' With no matching documents the maximum stays 0, so numbering starts at "1".
                lUltimo += 1
                ObtenerFolioDocumento = CStr(lUltimo)

            Catch ex As Exception
                ObtenerFolioDocumento = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ObtenerFolioDocumento", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns the current local year as two digits from the machine clock.
        ''' </summary>
        Public Function AñoActualYY() As String
            Try
                Return Format(Now, "yy")
            Catch ex As Exception
                AñoActualYY = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.AñoActualYY", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns False when sValor1 exactly equals any entry of the "|"-separated list sValor2,
        ''' and True otherwise. For example, "C" against "A|C" gives False.
        ''' </summary>
        Public Function MensajeSiEs(sValor1 As String, sValor2 As String, sMensaje As String) As Boolean
            Try
                Dim aValores() As String = Split(sValor2, "|")
                For Each sVal In aValores
                    ' The comparison is exact and case-sensitive, so "c" does not match "C".
                    If sValor1 = sVal Then
                        Throw New Exception(sMensaje)
                    End If
                Next
                Return True
            Catch ex As Exception
                MensajeSiEs = False
                ProcesarExcepcion(ex, "FuncionesLANMELIN.MensajeSiEs", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Looks up the contact linked to a user in engUser, then returns field sCampo of that
        ''' contact from orgContact, or "" on failure.
        ''' </summary>
        Public Function ObtenerOrgContactUserID(lUserID As Long, sCampo As String) As String
            Try
                Dim tUser As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tUser = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("engUser")

                Dim tContact As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tContact = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("orgContact")
                ' A ContactID that cannot be read as a number becomes 0, and the second lookup
                ' then searches for contact 0.
                Dim lContactID As Long = Val(tUser.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("UserID", CStr(lUserID), "", "=")}, "ContactID", "OR"))
                Return tContact.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ContactID", CStr(lContactID), "", "=")}, sCampo, "OR")

            Catch ex As Exception
                ObtenerOrgContactUserID = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ObtenerOrgContactUserID", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns field sCampo of the orgContact row with the given ContactID, or "" on failure.
        ''' </summary>
        Public Function ObtenerOrgContact(lContactID As Long, sCampo As String) As String
            Try

                Dim tContact As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tContact = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("orgContact")
                Return tContact.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ContactID", CStr(lContactID), "", "=")}, sCampo, "OR")

            Catch ex As Exception
                ObtenerOrgContact = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ObtenerOrgContact", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns field sCampo of the orgCustomer row with the given CustomerID, or "" on failure.
        ''' It is declared without a type, so the value comes back as Object.
        ''' </summary>
        Public Function ObtenerOrgCustomer(lCustomerID As Long, sCampo As String)
            Try

                Dim tCustomer As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tCustomer = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("orgCustomer")
                Return tCustomer.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("CustomerID", CStr(lCustomerID), "", "=")}, sCampo, "OR")

            Catch ex As Exception
                ObtenerOrgCustomer = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ObtenerOrgCustomer", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns field sCampo of an orgCustomer row found by BusinessEntityID rather than by
        ''' CustomerID, or "" on failure.
        ''' </summary>
        Public Function ObtenerOrgCustomerBusinessEntityID(lBusinessEntityID As Long, sCampo As String) As String
            Try
                Dim tCustomer As LANMELIN.Base.NucleoBaseDatos.TablaBase
                tCustomer = LANMELIN.Base.NucleoBaseDatos.TablaBase.s("orgCustomer")
                Return tCustomer.Buscar({LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("BusinessEntityID", CStr(lBusinessEntityID), "", "=")}, sCampo, "OR")

            Catch ex As Exception
                ObtenerOrgCustomerBusinessEntityID = ""
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ObtenerOrgCustomerBusinessEntityID", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Runs the shared bank-statement reconciliation and reports True when it finishes without
        ''' throwing.
        ''' </summary>
        Public Function ConciliacionAutomatica() As Boolean
            Try
                xeDocEdoCtaBanco.Conciliar()
                Return True
            Catch ex As Exception
                ConciliacionAutomatica = False
                ProcesarExcepcion(ex, "FuncionesLANMELIN.ConciliacionAutomatica", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Converts one three-digit group to Spanish words followed by a space, adding the scale
        ''' word for its position iIndice. Despite their names, uni, dec and cen hold the hundreds,
        ''' tens and units digits in that order.
        ''' </summary>
        Private Function ConvertirBloque(sBloque As String, iIndice As Integer) As String
            Try
                ' Indexing the string needs exactly three characters, which ImporteLetras
                ' guarantees by padding each group with the "000" format.
                Dim uni As String = sBloque(0)
                Dim dec As String = sBloque(1)
                Dim cen As String = sBloque(2)
                Dim sConv As New StringBuilder
                '**************************
                'centenas
                Select Case uni
                    Case 1
                        ' A hundreds digit of 1 reads "cien" only when the other two digits are
                        ' zero, so "100" gives "cien " and "105" gives "ciento cinco ".
                        If Val(dec & cen) < 1 Then
                            sConv.Append("cien ")
                        Else
                            sConv.Append("ciento ")
                        End If
                    Case 2
                        sConv.Append("doscientos ")
                    Case 3
                        sConv.Append("trescientos ")
                    Case 4
                        sConv.Append("cuatrocientos ")
                    Case 5
                        sConv.Append("quinientos ")
                    Case 6
                        sConv.Append("seiscientos ")
                    Case 7
                        sConv.Append("setecientos ")
                    Case 8
                        sConv.Append("ochocientos ")
                    Case 9
                        sConv.Append("novecientos ")
                End Select
                'decenas
                Select Case dec
                    ' Tens digit 1 adds "dieci" only for 16 to 19, joined to the units word below,
                    ' e.g. "17" becomes "diecisiete ". For 10 to 15, the units step writes "diez",
                    ' "once" through "quince" alone.
                    Case 1
                        If Val(cen) > 5 Then sConv.Append("dieci")
                    ' With a nonzero unit the joined form is used, so "23" becomes "veintitres "
                    ' and "21" becomes "veintiun ".
                    Case 2
                        If Val(cen) < 1 Then
                            sConv.Append("veinte ")
                        Else
                            sConv.Append("veinti")
                        End If
                    Case 3
                        If Val(cen) < 1 Then
                            sConv.Append("treinta ")
                        Else
                            sConv.Append("treinta y ")
                        End If
                    Case 4
                        If Val(cen) < 1 Then
                            sConv.Append("cuarenta ")
                        Else
                            sConv.Append("cuarenta y ")
                        End If
                    Case 5
                        If Val(cen) < 1 Then
                            sConv.Append("cincuenta ")
                        Else
                            sConv.Append("cincuenta y ")
                        End If
                    Case 6
                        If Val(cen) < 1 Then
                            sConv.Append("sesenta ")
                        Else
                            sConv.Append("sesenta y ")
                        End If
                    Case 7
                        If Val(cen) < 1 Then
                            sConv.Append("setenta ")
                        Else
                            sConv.Append("setenta y ")
                        End If
                    Case 8
                        If Val(cen) < 1 Then
                            sConv.Append("ochenta ")
                        Else
                            sConv.Append("ochenta y ")
                        End If
                    Case 9
                        If Val(cen) < 1 Then
                            sConv.Append("noventa ")
                        Else
                            sConv.Append("noventa y ")
                        End If
                End Select
                'unidades        
                Select Case cen
                    ' A units digit of 0 writes a word only for 10. Other multiples of ten were
                    ' already written by the tens step.
                    Case 0
                        If dec = 1 Then sConv.Append("diez ")
                    Case 1
                        ' A thousands group of just 1 adds no word, so 1000 reads "mil" rather
                        ' than "un mil", while 11000, 21000 and 101000 keep theirs.
                        If iIndice = 1 AndAlso Val(uni & dec) = 0 Then
                        Else
                            ' With tens digit 1 this becomes "once", otherwise the short form
                            ' "un", so "31" gives "treinta y un ".
                            If Val(dec) = 1 Then
                                sConv.Append("once ")
                            Else
                                sConv.Append("un ")
                            End If
                        End If
                    Case 2
                        If Val(dec) = 1 Then
                            sConv.Append("doce ")
                        Else
                            sConv.Append("dos ")
                        End If
                    Case 3
                        If Val(dec) = 1 Then
                            sConv.Append("trece ")
                        Else
                            sConv.Append("tres ")
                        End If
                    Case 4
                        If Val(dec) = 1 Then
                            sConv.Append("catorce ")
                        Else
                            sConv.Append("cuatro ")
                        End If
                    Case 5
                        If Val(dec) = 1 Then
                            sConv.Append("quince ")
                        Else
                            sConv.Append("cinco ")
                        End If
                    Case 6
                        sConv.Append("seis ")
                    Case 7
                        sConv.Append("siete ")
                    Case 8
                        sConv.Append("ocho ")
                    Case 9
                        sConv.Append("nueve ")
                End Select

                'coletilla del nivel
                Select Case iIndice
                    ' Group 0 holds the last three digits of the amount and adds no scale word.
                    Case 0

                    ' "mil" is skipped for an all-zero thousands group, so 1,000,005 reads "un
                    ' millon cinco " with no "mil".
                    Case 1
                        If Val(uni & dec & cen) > 0 Then
                            sConv.Append("mil ")
                        End If

                    ' Group value 1 takes the singular "millon" and values above 1 take
                    ' "millones", e.g. "002" gives "dos millones ".
                    Case 2
                        If Val(uni & dec & cen) > 1 Then
                            sConv.Append("millones ")
                        Else
                            sConv.Append("millon ")
                        End If
                    Case 3
                        If Val(uni & dec & cen) > 1 Then
                            sConv.Append("millones ")
                        Else
                            sConv.Append("millon ")
                        End If
                    ' Groups 4 and 5 add no scale word.
                    Case 4

                    Case 5


                End Select
                ' The words are returned still ending in a space, and ImporteLetras relies on that
                ' space to separate them from the words of the next group.
                Return sConv.ToString
            Catch ex As Exception
                MsgBox("bloque: " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
