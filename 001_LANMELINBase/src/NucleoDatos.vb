' Fills text templates from data tables. A template may hold [Espacio:Columna] tokens, <group
' nombre=.. columna=..> sections repeated once per distinct column value, and <detail nombre=..>
' sections repeated once per row. Informe cuts top-level groups and then details out of the
' template and leaves <[gpoX]> and <[detX]> placeholders in their place. Each Agrupacion repeats
' that cut on its own inner text, so nested sections become a tree of structures. At output time
' the tables in the shared TablasDatos list are matched to sections by name, tokens are replaced
' from the first row, and each placeholder is swapped for its section's rendered text. Funcion and
' Argumento separately split expressions such as NAME(a,b) into a tree of calls and arguments,
' each parsing the other's text.
Imports System.Text.RegularExpressions

Public Class NucleoDatos

    ''' <summary>
    ''' Shared by every caller in the process. Informe.Resultado walks it in list order, and
    ''' ObtenerDatos returns the first entry whose Name matches, so a later entry with the same name
    ''' is never found there.
    ''' </summary>
    Public Shared Property TablasDatos As New List(Of rtAppData)

    Public Shared Function PatronNodo(sNombre As String) As Object
        Try
            ' The class accepts any letters of the name in any order. For "group", tags such as
            ' <GROUP> or <Group> match, and so does any five-letter tag built only from those
            ' letters.
            Dim sLongNombre As String = "{" & sNombre.Length & "}"
            Dim sNombreCaseInsensitive As String = "[" & sNombre.ToUpper() & sNombre.ToLower() & "]"
            ' The tag name becomes a character class repeated for its length, so either case is
            ' accepted. For example, "group" gives "[GROUPgroup]{5}". InnerText uses [\W\w] to
            ' cross newlines and counts the opening and closing tags of that name (Nivel), so the
            ' match ends at the tag that closes its own opening one: nested sections of the same
            ' name stay inside the outer one, and sibling sections match one by one.
            Dim sPatron As String = String.Format("\<{0}{1}\ ?(?<Arguments>[^\>\<]*)\ ?\>(?<InnerText>(?>\<{0}{1}[^\>\<]*\>(?<Nivel>)|\<\/{0}{1}\>(?<-Nivel>)|(?!\<\/?{0}{1})[\W\w])+(?(Nivel)(?!)))\<\/{0}{1}\>", sNombreCaseInsensitive, sLongNombre)
            Return sPatron
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "NucleoDatos.PatronNodo", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Attributes are written as name="value", with an optional space before = and any spaces after
    ''' it. The value may hold only letters, digits and underscores, so a value containing a space,
    ''' hyphen or other non-word character does not match and that attribute is ignored.
    ''' </summary>
    Public Shared Function PatronAtributos() As Object
        Return "(?<Name>[\w]*)\ ?\=\ *\""+(?<Value>[\w]*)\""+"
    End Function

    ''' <summary>
    ''' Builds the token a template uses for a column. For example, Referencia("Ventas", "Total")
    ''' gives "[Ventas:Total]".
    ''' </summary>
    Public Shared Function Referencia(sNameSpace As String, sNombre As String) As String
        Return String.Format("[{0}:{1}]", sNameSpace, sNombre)
    End Function

    ''' <summary>
    ''' Linear search by exact, case-sensitive Name. When nothing matches, the thrown error goes to
    ''' ProcesarExcepcion and whatever that returns becomes the result.
    ''' </summary>
    Public Shared Function ObtenerDatos(sNombre As String) As rtAppData
        Try
            For Each oBloque As rtAppData In TablasDatos
                If oBloque.Name = sNombre Then
                    Return oBloque
                End If
            Next
            Throw New Exception("No se encontro la tabla de datos " & sNombre)
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "NucleoDatos.ObtnerDatos", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Treats sPlantilla as template text, not as a file path. It fills the text from every table
    ''' in TablasDatos, so those tables must be registered before the call.
    ''' </summary>
    Public Shared Function GenerarDocumento(sPlantilla As String) As String
        Try
            Dim oPlantilla As New Informe(sPlantilla, False)
            Return oPlantilla.Resultado
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "NucleoDatos.GenerarDocumento", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' With the default namespace, tokens look like [Espacio:Columna] unless another namespace is
    ''' given.
    ''' </summary>
    Public Shared Function ProcesarCadena(sCadena As String, drDatos As DataRow, Optional sNameSpace As String = "Espacio") As String
        Try
            Dim sbCadena As New Text.StringBuilder(sCadena)
            ProcesarCadena(sbCadena, drDatos, sNameSpace)
            Return sbCadena.ToString
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "NucleoDatos.ProcesarCadena", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces in place every [sNameSpace:column] token for each column of the row's table,
    ''' ordinal and case-sensitive as StringBuilder.Replace is, and DBNull values become "". A token
    ''' naming a column the table lacks is left as it is. Columns are handled in table order, so a
    ''' value that itself contains a token of a later column gets that token replaced too.
    ''' </summary>
    Public Shared Sub ProcesarCadena(sbCadena As Text.StringBuilder, drDatos As DataRow, Optional sNameSpace As String = "Espacio")
        Try
            For Each oColumn As DataColumn In drDatos.Table.Columns
                sbCadena.Replace(Referencia(sNameSpace, oColumn.ColumnName), drDatos(oColumn.ColumnName).ToString)
            Next
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "NucleoDatos.ProcesarCadena", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' One call in an expression: Nombre is its name and Argumentos its top-level arguments. Each
    ''' argument parses its own nested calls, so building a Funcion builds the whole call tree below
    ''' it.
    ''' </summary>
    Public Class Funcion
        Public Property Nombre As String
        Public Property Argumentos As List(Of Argumento)
        Private _Definicion As String
        Public Property Definicion As String
            Get
                Return _Definicion
            End Get
            Set(value As String)
                _Definicion = value
                ' Takes the first run of word characters directly followed by '(' as the name. For
                ' "x+SUMA(1,2)" Nombre is "SUMA", and a dotted "A.B(1)" gets Nombre "B". When no
                ' such run exists, Nombre and Argumentos keep their previous values.
                Dim rGrupos As Regex = New Regex("(?<Funcion>[\w]+)\(+")
                Dim mMatch As Match = rGrupos.Match(_Definicion)
                If mMatch.Success Then
                    Me.Nombre = mMatch.Groups("Funcion").Value
                    Me.Argumentos = LANMELIN.Base.NucleoDatos.Argumento.ObtenerListaArgumentos(_Definicion)
                End If
            End Set
        End Property

        Public Sub New()
            Argumentos = New List(Of Argumento)
        End Sub

        Public Sub New(sDefinicion As String)
            Argumentos = New List(Of Argumento)
            Definicion = sDefinicion
        End Sub

        ''' <summary>
        ''' Returns the argument texts as they were written, with spaces kept. For example, "f(1,
        ''' 2)" gives {"1", " 2"}.
        ''' </summary>
        Public Function ObtenerArgumentos() As Object()
            Try
                If Me.Argumentos.Count < 1 Then
                    Return New Object() {}
                ElseIf Me.Argumentos.Count = 1 Then
                    ' A call with empty parentheses such as "f()" still yields one argument with
                    ' an empty definition, because the closing ')' always closes an argument, so
                    ' that case is treated as having no arguments.
                    If Me.Argumentos(0).Definicion = "" Then
                        Return New Object() {}
                    End If
                End If
                Dim oArguments(Me.Argumentos.Count - 1) As Object
                Dim lIndex As Long = 0
                For Each oArguement In Me.Argumentos
                    oArguments(lIndex) = oArguement.Definicion
                    lIndex += 1
                Next
                Return oArguments
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Funcion.ObtenerArgumentos", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns the calls found at the top level of the text, in order; calls nested in their
        ''' arguments appear only through those arguments' own Funciones. A name is a run of ASCII
        ''' letters and dots directly before '('. Any other character, digits and spaces included,
        ''' discards the name collected so far. So in "x MAX(1,2)" only MAX(1,2) is taken, and
        ''' "F2(x)" gives no call at all.
        ''' </summary>
        Public Shared Function ObtenerListaFunciones(sValor As String) As List(Of Funcion)
            Try
                Dim rNombre As New Regex("[a-zA-Z\.]")
                Dim lsFunciones As New List(Of Funcion)
                Dim lsPila As New List(Of Char)
                Dim sDefinicion As String = ""
                Dim bObtenerArgumentos As Boolean = False
                Dim lCantidadComillas As Integer = 0
                Dim lNiveles As Integer = 0

                For Each cCaracter As Char In sValor
                    Dim cPilaSiguiente As Char
                    If lsPila.Count > 0 Then
                        cPilaSiguiente = lsPila(lsPila.Count - 1)
                    Else
                        cPilaSiguiente = Nothing
                    End If
                    If (CStr(cCaracter) = """" OrElse CStr(cCaracter) = "'") AndAlso (CStr(cPilaSiguiente) = """" OrElse CStr(cPilaSiguiente) = "'") Then
                        lCantidadComillas += 1
                    End If
                    ' Inside a quoted literal every character is copied, and either quote
                    ' character ends the literal, whichever one opened it.
                    If lCantidadComillas > 0 Then
                        If CStr(cCaracter) = """" OrElse CStr(cCaracter) = "'" Then
                            lCantidadComillas = 0
                        End If
                        sDefinicion &= cCaracter
                    Else
                        ' While arguments are collected, parentheses are counted from 1 for the
                        ' opening one. When the count drops below 1 the closing ')' has already
                        ' been copied, so the full text, such as "MAX(1,(2))", is handed to a new
                        ' Funcion.
                        If bObtenerArgumentos Then
                            sDefinicion &= cCaracter
                            If CStr(cCaracter) = """" OrElse CStr(cCaracter) = "'" Then
                                ' From here until the closing quote the literal branch above
                                ' handles the characters, so parentheses inside the literal are
                                ' not counted.
                                lCantidadComillas = 1
                            End If
                            If CStr(cCaracter) = "(" Then
                                lNiveles += 1
                            End If
                            If CStr(cCaracter) = ")" Then
                                lNiveles -= 1
                            End If
                            If lNiveles < 1 Then
                                bObtenerArgumentos = False
                                lsFunciones.Add(New Funcion(sDefinicion))
                                sDefinicion = ""
                            End If
                        Else
                            If rNombre.IsMatch(cCaracter) Then
                                sDefinicion &= cCaracter
                                If CStr(cCaracter) = "(" AndAlso sDefinicion.Length > 1 Then
                                    bObtenerArgumentos = True
                                    lNiveles = 1
                                End If
                            ElseIf (CStr(cCaracter) = "(" AndAlso sDefinicion.Length > 0) Then
                                sDefinicion &= cCaracter
                                bObtenerArgumentos = True
                                lNiveles = 1
                            Else
                                sDefinicion = ""
                            End If
                        End If
                    End If
                Next
                ' Text that ends inside a literal or with a call still open is reported as an
                ' error through ProcesarExcepcion rather than returned as a partial list.
                If lCantidadComillas > 0 Then
                    Throw New Exception("se esperaba "" o ' en: " & sDefinicion)
                End If
                If lNiveles > 0 Then
                    Throw New Exception("se esperaba ) en: " & sDefinicion)
                End If
                Return lsFunciones
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Funcion.ObtenerListaFunciones", False, Nothing, False)
            End Try
        End Function
    End Class

    ''' <summary>
    ''' One argument's text, whose setter finds the calls within it. Together with
    ''' Funcion.Definicion this forms a mutual recursion that ends when an argument holds no further
    ''' call.
    ''' </summary>
    Public Class Argumento
        Public Property Funciones As List(Of Funcion)
        Private _Definicion As String
        Public Property Definicion As String
            Get
                Return _Definicion
            End Get
            Set(value As String)
                _Definicion = value
                Me.Funciones = LANMELIN.Base.NucleoDatos.Funcion.ObtenerListaFunciones(_Definicion)
            End Set
        End Property

        Public Sub New()
            Funciones = New List(Of Funcion)
        End Sub

        Public Sub New(sDefinicion As String)
            Funciones = New List(Of Funcion)
            Definicion = sDefinicion
        End Sub

        ''' <summary>
        ''' Splits the text after the first '(' at top-level commas and ignores anything before that
        ''' '('. Commas inside quotes or nested parentheses stay in the argument, so
        ''' "SUMA(1,MAX(2,3))" gives "1" and "MAX(2,3)". Spaces are kept and the separators
        ''' themselves are dropped.
        ''' </summary>
        Public Shared Function ObtenerListaArgumentos(sFuncion As String) As List(Of Argumento)
            Try
                Dim bObtenerArgumentos As Boolean = False
                Dim lCantidadComillas As Integer = 0
                Dim lNiveles As Integer = 0
                Dim lsArgumentos As New List(Of Argumento)
                Dim sDefinicion As String = ""
                For Each cCaracter As Char In sFuncion
                    ' A quote is counted on entry and any quote character closes it, so 'a,b' or
                    ' "a,b" stays one argument.
                    If lCantidadComillas > 0 Then
                        If CStr(cCaracter) = """" OrElse CStr(cCaracter) = "'" Then
                            lCantidadComillas -= 1
                        End If
                        sDefinicion &= cCaracter
                    Else
                        ' Inside nested parentheses only '(' and ')' are tracked, and quote
                        ' characters there are copied without opening a literal.
                        If lNiveles > 0 Then
                            If CStr(cCaracter) = ")" Then
                                lNiveles -= 1
                                sDefinicion &= cCaracter
                            ElseIf CStr(cCaracter) = "(" Then
                                lNiveles += 1
                                sDefinicion &= cCaracter
                            Else
                                sDefinicion &= cCaracter
                            End If
                        Else
                            If bObtenerArgumentos Then
                                If CStr(cCaracter) = """" OrElse CStr(cCaracter) = "'" Then
                                    lCantidadComillas += 1
                                End If
                                If CStr(cCaracter) = "(" Then
                                    ' Assignment is enough here instead of incrementing, because
                                    ' this branch runs only at depth 0.
                                    lNiveles = 1
                                End If
                                ' Only at depth 0 do ',' and ')' end an argument, so the ')' that
                                ' closes the whole call produces the last argument.
                                If CStr(cCaracter) = "," OrElse CStr(cCaracter) = ")" Then
                                    lsArgumentos.Add(New Argumento(sDefinicion))
                                    sDefinicion = ""
                                Else
                                    sDefinicion &= cCaracter
                                End If
                            Else
                                If CStr(cCaracter) = "(" Then
                                    bObtenerArgumentos = True
                                End If
                            End If
                        End If
                    End If
                Next
                Return lsArgumentos
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Argumento.ObtenerListaArgumentos", False, Nothing, False)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Parsed form of a whole document template. Plantilla holds the template with its top-level
    ''' sections replaced by placeholders, and Agrupaciones and Detalles hold those sections.
    ''' </summary>
    Public Structure Informe
        Public Property Plantilla As String
        Public ReadOnly Property Agrupaciones As List(Of LANMELIN.Base.NucleoDatos.Agrupacion)
        Public ReadOnly Property Detalles As List(Of LANMELIN.Base.NucleoDatos.Detalle)

        ''' <summary>
        ''' bEsArchivo selects whether sPlantilla is a path read through
        ''' NucleoLANMELIN.Cadenas.DesdeArchivo or the template text itself.
        ''' </summary>
        Sub New(sPlantilla As String, bEsArchivo As Boolean)
            Try
                If bEsArchivo Then
                    Me.Plantilla = NucleoLANMELIN.Cadenas.DesdeArchivo(sPlantilla)
                Else
                    Me.Plantilla = sPlantilla
                End If
                ' Plantilla is passed ByRef, so VB copies the rewritten template back into the
                ' property. Group nodes become <[gpoNombre]> first, and only then are details
                ' searched, so detail nodes inside a group have already left the document text and
                ' belong to that group. Top-level sections get no default name, so each one needs
                ' a nombre attribute.
                Me._Agrupaciones = LANMELIN.Base.NucleoDatos.Agrupacion.ObtenerAgrupaciones(Me.Plantilla)
                Me._Detalles = LANMELIN.Base.NucleoDatos.Detalle.ObtenerDetalles(Me.Plantilla)
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "DocumentoReferenciado.New", False, Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' Tables are handled in TablasDatos order. A table with no rows is skipped entirely, so
        ''' its tokens and placeholders stay in the output. Otherwise, [Name:column] tokens take the
        ''' first row's values, and every group or detail whose name equals the table's Name renders
        ''' over the whole table into its placeholder. A section whose name matches no table keeps
        ''' its placeholder.
        ''' </summary>
        Public Function Resultado() As String
            Try
                Dim sbPlantilla As New Text.StringBuilder(Me.Plantilla)
                For Each oBloque As rtAppData In LANMELIN.Base.NucleoDatos.TablasDatos
                    Dim dtDatos As DataTable = oBloque.ObtenerTabla(False)
                    If dtDatos.Rows.Count < 1 Then Continue For
                    LANMELIN.Base.NucleoDatos.ProcesarCadena(sbPlantilla, dtDatos.Rows(0), oBloque.Name)
                    For Each oAgrupacion In Me.Agrupaciones
                        If oAgrupacion.Nombre = oBloque.Name Then
                            ' Groups sharing a name share one placeholder, and Replace fills every
                            ' copy of it, so the first such group's output appears in all of them.
                            sbPlantilla.Replace(String.Format("<[gpo{0}]>", oAgrupacion.Nombre), oAgrupacion.Resultado(dtDatos))
                        End If
                    Next
                    For Each oDetalle In Me.Detalles
                        If oDetalle.Nombre = oBloque.Name Then
                            sbPlantilla.Replace(String.Format("<[det{0}]>", oDetalle.Nombre), oDetalle.Resultado(dtDatos))
                        End If
                    Next
                Next
                Return sbPlantilla.ToString
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "DocumentoReferenciado.Resultado", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Renders against one given table instead of TablasDatos, with sNameSpace naming both the
        ''' tokens and the placeholders. An empty table yields an empty string rather than the
        ''' unfilled template.
        ''' </summary>
        Public Function Resultado(dtDatos As DataTable, sNameSpace As String) As String
            Try
                Dim sbPlantilla As New Text.StringBuilder(Me.Plantilla)
                If dtDatos.Rows.Count < 1 Then Return ""
                NucleoDatos.ProcesarCadena(sbPlantilla, dtDatos.Rows(0), sNameSpace)
                For Each oAgrupacion In Me.Agrupaciones
                    ' The placeholder is looked up by sNameSpace, not by each group's Nombre.
                    ' After the first replacement, later iterations find nothing left to replace,
                    ' though each group's Resultado still runs.
                    sbPlantilla.Replace(String.Format("<[gpo{0}]>", sNameSpace), oAgrupacion.Resultado(dtDatos))
                Next
                For Each oDetalle In Me.Detalles
                    sbPlantilla.Replace(String.Format("<[det{0}]>", sNameSpace), oDetalle.Resultado(dtDatos))
                Next
                Return sbPlantilla.ToString
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "DocumentoReferenciado.Resultado", False, Nothing, False)
            End Try
        End Function

    End Structure

    ''' <summary>
    ''' A group section: its template is repeated once per distinct value of Columna, and each copy
    ''' is filled from the rows holding that value.
    ''' </summary>
    Public Structure Agrupacion
        Public Property Nombre As String
        Public Property Columna As String
        Public Property Plantilla As String
        Public Property SubAgrupaciones As List(Of Agrupacion)
        Public Property Detalles As List(Of LANMELIN.Base.NucleoDatos.Detalle)
        Public ReadOnly Property IndiceReferencia As Long

        Sub New(sNombre As String, sColumna As String, sPlantilla As String)
            Try
                Me.Nombre = sNombre
                Me.Columna = sColumna
                Me.Plantilla = sPlantilla
                ' Nested groups and details without a nombre take this group's name. Plantilla is
                ' passed ByRef, so it keeps only placeholders where those nested sections were,
                ' and groups are cut before details as in Informe.
                Me.SubAgrupaciones = ObtenerAgrupaciones(Me.Plantilla, Me.Nombre)
                Me.Detalles = LANMELIN.Base.NucleoDatos.Detalle.ObtenerDetalles(Me.Plantilla, Me.Nombre)
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Agrupacion.Resultado", False, Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' Collects the distinct values of Columna as text, in order of first appearance. DBNull
        ''' and an empty string both give "", so they fall into one value. The list search is
        ''' linear, so the cost grows with rows times distinct values.
        ''' </summary>
        Private Function ObtenerFiltros(dtDatos As DataTable) As List(Of String)
            Try
                Dim lsFiltros As New List(Of String)
                For Each drDatos As DataRow In dtDatos.Rows
                    If Not lsFiltros.Contains(drDatos(Columna).ToString) Then
                        lsFiltros.Add(drDatos(Columna).ToString)
                    End If
                Next
                Return lsFiltros
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Agrupacion.ObtenerFiltros", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' For rows with Columna values A, B, A, the filters are "A" and "B", giving two copies:
        ''' the first filled from the two A rows and the second from the B row. Each copy is written
        ''' with WriteLine, so a line break follows every copy.
        ''' </summary>
        Public Function Resultado(dtDatos As DataTable) As String
            Try
                If dtDatos.Rows.Count < 1 Then Return ""
                Dim sbConstruccion As New Text.StringBuilder
                Dim swContruccion As New IO.StringWriter(sbConstruccion)
                For Each sFiltro As String In ObtenerFiltros(dtDatos)
                    ' Single quotes in the value are doubled so that it stays inside the quoted
                    ' literal of the filter expression. For example, the value d'Or gives
                    ' Columna='d''Or'.
                    Dim dtTabla As DataTable = NucleoLANMELIN.Datos.FiltroTabla(dtDatos, String.Format("{0}='{1}'", Columna, sFiltro.Replace("'", "''")))
                    If dtTabla.Rows.Count < 1 Then Continue For
                    ' Tokens in the group's own template take values from the first row of the
                    ' subset. A column that varies inside the subset therefore shows only that
                    ' first row's value.
                    Dim sbPlantilla As New Text.StringBuilder(NucleoDatos.ProcesarCadena(Plantilla, dtTabla.Rows(0), Nombre))
                    For Each oSubAgrupacion In Me.SubAgrupaciones
                        ' Nested groups and details render over just the subset, so each level of
                        ' nesting narrows the rows further.
                        sbPlantilla.Replace(String.Format("<[gpo{0}]>", oSubAgrupacion.Nombre), oSubAgrupacion.Resultado(dtTabla))
                    Next
                    For Each oDetalle In Me.Detalles
                        sbPlantilla.Replace(String.Format("<[det{0}]>", oDetalle.Nombre), oDetalle.Resultado(dtTabla))
                    Next
                    swContruccion.WriteLine(sbPlantilla.ToString)
                Next
                swContruccion.Flush()
                swContruccion.Close()
                Return sbConstruccion.ToString
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Agrupacion.Resultado", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Regex.Matches returns non-overlapping matches, and the node pattern balances same-named
        ''' tags, so only the outermost groups are found here. Groups inside them are found when
        ''' their parent's constructor calls this again on its inner text. Matches runs on a
        ''' snapshot string, so edits to sbPlantilla during the loop do not disturb it. sPlantilla
        ''' is written back only after the whole loop succeeds.
        ''' </summary>
        Public Shared Function ObtenerAgrupaciones(ByRef sPlantilla As String, Optional sNombre As String = "") As List(Of LANMELIN.Base.NucleoDatos.Agrupacion)
            Try
                Dim lsAgrupaciones As New List(Of Agrupacion)
                Dim sbPlantilla As New Text.StringBuilder(sPlantilla)
                Dim rAgrupaciones As New Regex(LANMELIN.Base.NucleoDatos.PatronNodo("group"))
                Dim lIndice As Long = 0
                For Each moAgrupacion As Match In rAgrupaciones.Matches(sbPlantilla.ToString)
                    Dim rAtributos As New Regex(LANMELIN.Base.NucleoDatos.PatronAtributos)
                    Dim sNombreAgrupacion As String = ""
                    Dim sColumna As String = ""
                    For Each moAtributos As Match In rAtributos.Matches(moAgrupacion.Groups("Arguments").Value)
                        ' Attribute names are compared case-insensitively, a repeated attribute
                        ' keeps its last value, and unknown attributes are ignored.
                        Select Case moAtributos.Groups("Name").Value.ToLower
                            Case "nombre"
                                sNombreAgrupacion = moAtributos.Groups("Value").Value
                            Case "columna"
                                sColumna = moAtributos.Groups("Value").Value
                            Case Else
                                Continue For
                        End Select
                    Next
                    ' A nameless group is an error at document level, but a nested one inherits
                    ' the enclosing group's name, so its tokens use that same namespace.
                    If sNombreAgrupacion = "" Then
                        If sNombre = "" Then
                            Throw New Exception("Una agrupación a nivel de documento, debe tener nombre asignado")
                        Else
                            sNombreAgrupacion = sNombre
                        End If
                    End If
                    ' Columna is required for every group, nested ones included, because it
                    ' decides how the rows are split.
                    If sColumna = "" Then Throw New Exception("Una agrupación a nivel de documento, debe tener columna")
                    lsAgrupaciones.Add(New Agrupacion(sNombreAgrupacion, sColumna, moAgrupacion.Groups("InnerText").Value))
                    ' Replacing the node's full text also replaces any identical copy elsewhere.
                    ' Duplicates therefore collapse onto one placeholder, while each one still
                    ' adds an entry to the list.
                    sbPlantilla.Replace(moAgrupacion.Value, String.Format("<[gpo{0}]>", sNombreAgrupacion))
                Next
                sPlantilla = sbPlantilla.ToString
                Return lsAgrupaciones
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Agrupacion.ObtenerAgrupaciones", False, Nothing, False)
            End Try
        End Function

    End Structure

    ''' <summary>
    ''' A detail section: its template is repeated once per row, with [Nombre:column] tokens filled
    ''' from that row.
    ''' </summary>
    Public Structure Detalle
        Public Property Nombre As String
        Public Property Plantilla As String

        Public Sub New(sNombre As String, sPlantilla As String)
            Try
                Me.Nombre = sNombre
                Me.Plantilla = sPlantilla
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Agrupacion.New", False, Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' Each row starts from a fresh copy of the template, so rows never see each other's
        ''' values. Zero rows give an empty string, and each copy ends with a line break.
        ''' </summary>
        Public Function Resultado(dtDatos As DataTable) As String
            Try
                Dim sbConstruccion As New Text.StringBuilder
                Dim swConstruccion As New IO.StringWriter(sbConstruccion)
                For Each drDatos As DataRow In dtDatos.Rows
                    Dim sbPlantilla As New Text.StringBuilder(Me.Plantilla)
                    For Each oColumn As DataColumn In drDatos.Table.Columns
                        Dim sReferencia As String = LANMELIN.Base.NucleoDatos.Referencia(Me.Nombre, oColumn.ColumnName)
                        sbPlantilla.Replace(sReferencia, drDatos(oColumn.ColumnName).ToString)
                    Next
                    swConstruccion.WriteLine(sbPlantilla.ToString)
                Next
                swConstruccion.Flush()
                swConstruccion.Close()
                Return sbConstruccion.ToString
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Detalle.Resultado", False, Nothing, False)
            End Try
        End Function

        ''' <summary>
        ''' Works like Agrupacion.ObtenerAgrupaciones but for &lt;detail&gt; nodes, which need only
        ''' a name. Inner text is not searched again, so a &lt;detail&gt; inside a detail stays as
        ''' literal text of the outer one's template.
        ''' </summary>
        Public Shared Function ObtenerDetalles(ByRef sPlantilla As String, Optional sNombre As String = "") As List(Of LANMELIN.Base.NucleoDatos.Detalle)
            Try
                Dim sbPlantilla As New Text.StringBuilder(sPlantilla)
                Dim rDetalles As New Regex(LANMELIN.Base.NucleoDatos.PatronNodo("detail"))
                Dim lsAgrupaciones As New List(Of LANMELIN.Base.NucleoDatos.Detalle)
                For Each moAgrupacion As Match In rDetalles.Matches(sbPlantilla.ToString)
                    Dim rAtributos As New Regex(LANMELIN.Base.NucleoDatos.PatronAtributos)
                    Dim sNombreDetalle As String = ""
                    For Each moAtributos As Match In rAtributos.Matches(moAgrupacion.Groups("Arguments").Value)
                        Select Case moAtributos.Groups("Name").Value.ToLower
                            Case "nombre"
                                sNombreDetalle = moAtributos.Groups("Value").Value
                            Case Else
                                Continue For
                        End Select
                    Next
                    ' As with groups, a nested detail without nombre takes the enclosing group's
                    ' name and so fills that group's tokens once per row.
                    If sNombreDetalle = "" Then
                        If sNombre = "" Then
                            Throw New Exception("Un detalle a nivel de documento, debe tener nombre asignado")
                        Else
                            sNombreDetalle = sNombre
                        End If
                    End If
                    lsAgrupaciones.Add(New Detalle(sNombreDetalle, moAgrupacion.Groups("InnerText").Value))
                    ' The whole node, tags included, is swapped for the placeholder, as groups do.
                    ' Every other copy of the same node is replaced as well.
                    sbPlantilla.Replace(moAgrupacion.Value, String.Format("<[det{0}]>", sNombreDetalle))
                Next
                sPlantilla = sbPlantilla.ToString
                Return lsAgrupaciones
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "Detalle.ObtenerDetalles", False, Nothing, False)
            End Try
        End Function

    End Structure

End Class
