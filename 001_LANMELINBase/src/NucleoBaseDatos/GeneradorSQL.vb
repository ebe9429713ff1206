Imports LANMELIN.Base.NucleoLANMELIN

Namespace NucleoBaseDatos
''' <summary>
''' Builds SQL text by string formatting: the In* methods return single clauses or conditions, and
''' the Consulta* methods join those clauses into one statement. None of the methods run anything
''' against the database.
''' </summary>
Public Class GeneradorSQL
    ''' <summary>
    ''' Joins the column names with commas through ListaDelimitada. If anything throws, the value
    ''' from ProcesarExcepcion is returned in place of the SQL, and the same pattern is used by
    ''' every public method here.
    ''' </summary>
    Public Shared Function InSELECT( _
        ByVal aColumnas As String()) As String

        Try
            Return String.Format("SELECT {0}", _
                                 ListaDelimitada(aColumnas, ","))

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InSELECT", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' This overload lists the columns explicitly. Its companion overload below selects every
    ''' column with *.
    ''' </summary>
    Public Shared Function InSELECT_FROM( _
        ByVal sTabla As String, _
        ByVal aColumnas As String()) As String

        Try
            Return String.Format("SELECT {0} FROM {1}", _
                                 ListaDelimitada(aColumnas, ","), _
                                 sTabla)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InSELECT_FROM", False, Nothing, False)
        End Try
    End Function

    Public Shared Function InSELECT_FROM( _
        ByVal sTabla As String) As String

        Try
            Return String.Format("SELECT * FROM {0}", _
                                 sTabla)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InSELECT_FROM", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns only the DELETE part. The condition comes from InWHERE and is appended by
    ''' ConsultaEliminacion.
    ''' </summary>
    Public Shared Function InDELETE_FROM( _
        ByVal sTabla As String) As String

        Try
            Return String.Format("DELETE FROM {0}", _
                                 sTabla)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InDELETE_FROM", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Each condition is joined with the operator padded by spaces, which is " Or " by default. For
    ''' example, {"[A]=1","[B]=2"} with "And" gives "WHERE [A]=1 And [B]=2".
    ''' </summary>
    Public Shared Function InWHERE( _
        ByVal aSentencias As String(), _
        Optional ByVal sOperadorCondicional As String = "Or") As String

        Try
            Return String.Format("WHERE {0}", _
                                 ListaDelimitada(aSentencias, " " & sOperadorCondicional & " "))

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InWHERE", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Wraps a single prebuilt condition, such as the output of InCondicionIN, without joining
    ''' anything.
    ''' </summary>
    Public Shared Function InWHERE( _
        ByVal sInIN As String) As String

        Try
            Return String.Format("WHERE {0}", _
                                 sInIN)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InWHERE", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Single quotes in the value are doubled so they stay inside the literal. For example, column
    ''' Nombre with value O'Neil gives [Nombre] like '%O''Neil%'.
    ''' </summary>
    Public Shared Function InCondicionLike( _
        ByVal sColumna As String, _
        ByVal sValor As String) As String

        Try
            Return String.Format("[{0}] like '%{1}%'", _
                                sColumna, _
                                DuplicarComillas(sValor))

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InCondicionLike", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' sContexto is written on both sides of the value, so "'" makes a string literal and "" leaves
    ''' a numeric value bare. sOperador sits between the bracketed column and the value.
    ''' </summary>
    Public Shared Function InCondicion( _
        ByVal sColumna As String, _
        ByVal sValor As String, _
        Optional ByVal sContexto As String = "", _
        Optional ByVal sOperador As String = "=")

        Try
            Dim sValorCondicion As String = sValor
            ' Quotes are doubled only when the context is a single quote. For example, Nombre,
            ' O'Neil, "'" gives [Nombre]='O''Neil', while Edad, 30, "", ">" gives [Edad]>30.
            If sContexto = "'" Then sValorCondicion = DuplicarComillas(sValor)
            Return String.Format("[{0}]{3}{1}{2}{1}", _
                                 sColumna, _
                                 sContexto, _
                                 sValorCondicion, _
                                 sOperador)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InCondicion", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' The list is inserted as given, so its items must already be quoted and delimited. The column
    ''' is not bracketed here, unlike in the condition builders.
    ''' </summary>
    Public Shared Function InCondicionIN(ByVal sColumna As String, _
                                         ByVal sListaDelimitada As String)
        Try
            Return String.Format("{0} IN ( {1} )", _
                                 sColumna, _
                                 sListaDelimitada)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL. InCondicionIN", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a column=value assignment. Embedded single quotes are rewritten as concatenations
    ''' with character code 39 instead of being doubled.
    ''' </summary>
    Public Shared Function InSentencia(ByVal sCampo As String, _
                                       ByVal sValor As String, _
                                       Optional ByVal sConexto As String = "") As String

        Try
            Dim sValorSentencia As String = sValor

            ' Determinar si es necesario crear una cadena concatenada o añadir caracteres
            If sValor Is Nothing Then GoTo LlegoAlFinal
            ' The rewrite runs only when the value holds a quote and the context itself is a
            ' quote.
            If sValor.Contains("'") AndAlso sConexto = "'" Then

                Dim aSentencias() As String = Split(sValor, sConexto)
                ' The concatenation operator and the character function depend on the current
                ' connection type: + and char for SQL Server, and & and chr otherwise.
                Dim sOperadorConcatenacion As String = IIf(BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer, "+", "&")
                Dim sFuncionConversion As String = IIf(BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer, "char", "chr")
                ' Closes the open literal, appends the code for a quote, and reopens the literal.
                ' With + and char, this gives ' + char(39) + '.
                Dim sFormato As String = "' {0} {1}(39) {0} '"

                sValorSentencia = aSentencias(0)

                ' Worked example: O'Neil splits into "O" and "Neil", which become O' + char(39) +
                ' 'Neil. The final return wraps this as [Campo]='O' + char(39) + 'Neil'.
                For i As Integer = 1 To aSentencias.Length - 1 Step 1
                    sValorSentencia &= String.Format(sFormato, sOperadorConcatenacion, sFuncionConversion) & aSentencias(i)
                Next

            End If

LlegoAlFinal:
            Return String.Format("[{0}]={1}{2}{1}", _
                                  sCampo, _
                                  sConexto, _
                                  sValorSentencia)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InSentencia", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Each entry is expected to be a ready assignment, for example from InSentencia, and the
    ''' entries are joined with commas after SET.
    ''' </summary>
    Public Shared Function InUPDATE( _
        ByVal sTabla As String, _
        ByVal aSenetencias As String()) As String

        Try
            Return String.Format("UPDATE {0} SET {1}", _
                                 sTabla, _
                                 ListaDelimitada(aSenetencias, ","))

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InUPDATE", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns only INSERT INTO with its column list and a trailing space. The source rows are
    ''' supplied by the SELECT that ConsultaAgregado appends.
    ''' </summary>
    Public Shared Function InINSERT(ByVal sTabla As String, _
                                    ByVal aColumnas As String()) As String
        Try
            Return String.Format("INSERT INTO {0} ( {1} ) ", _
                                 sTabla, _
                                 ListaDelimitada(aColumnas, ","))

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.InINSERT", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Combines an INSERT header with a SELECT into a single INSERT ... SELECT statement ending in
    ''' a semicolon.
    ''' </summary>
    Public Shared Function ConsultaAgregado(ByVal sInINSERT As String, _
                                            ByVal sInSELECT As String) As String
        Try
            Dim sFormatoConsulta As String = "{0} {1};"
            ' The connection type and catalog are read from BaseDatos.ConexionActual at call time.
            ' The prefix therefore follows whichever connection is current when the method runs.
            ' This overload puts the catalog name in brackets.
            If BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer Then
                sFormatoConsulta = "USE [" & BaseDatos.ConexionActual.Catalogo & "] " & sFormatoConsulta
            End If
            Return String.Format(sFormatoConsulta, _
                                 sInINSERT, _
                                 sInSELECT)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.ConsultaAgregado", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' This overload has no WHERE clause, so the UPDATE applies to every row of the table.
    ''' </summary>
    Public Shared Function ConsultaActualizacion(ByVal sInUPDATE As String) As String
        Try
            Dim sFormatoConsulta As String = "{0};"
            ' For SQL Server, a USE on the current catalog is placed before the statement.
            If (BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer) Then
                sFormatoConsulta = "USE " & BaseDatos.ConexionActual.Catalogo & " " & sFormatoConsulta
            End If
            Return String.Format(sFormatoConsulta, _
                                 sInUPDATE)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.ConsultaActualizacion", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Appends the WHERE text after one space and ends the statement with a semicolon.
    ''' </summary>
    Public Shared Function ConsultaActualizacion(ByVal sInUPDATE As String, _
                                                 ByVal sInWHERE As String) As String

        Try
            Dim sFormatoConsulta As String = "{0} {1};"
            If BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer Then
                sFormatoConsulta = "USE " & BaseDatos.ConexionActual.Catalogo & " " & sFormatoConsulta
            End If
            Return String.Format(sFormatoConsulta, _
                                 sInUPDATE, _
                                 sInWHERE)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.ConsultaActualizacion", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Wraps a SELECT ... FROM clause as a complete statement. It adds the catalog prefix for SQL
    ''' Server and ends the statement with a semicolon.
    ''' </summary>
    Public Shared Function ConsultaSeleccion(ByVal sInSELECT_FROM As String)

        Try
            Dim sFormatoConsulta As String = "{0};"
            If BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer Then
                sFormatoConsulta = "USE " & BaseDatos.ConexionActual.Catalogo & " " & sFormatoConsulta
            End If
            Return String.Format(sFormatoConsulta, _
                                 sInSELECT_FROM)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.ConsultaSeleccion", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Joins the SELECT and WHERE parts with a single space. This format adds no trailing
    ''' semicolon.
    ''' </summary>
    Public Shared Function ConsultaSeleccion(ByVal sInSELECT_FROM As String, _
                                             ByVal sInWHERE As String)
        Try
            Dim sFormatoConsulta As String = "{0} {1}"
            If BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer Then
                sFormatoConsulta = "USE " & BaseDatos.ConexionActual.Catalogo & " " & sFormatoConsulta
            End If
            Return String.Format(sFormatoConsulta, _
                                 sInSELECT_FROM, _
                                 sInWHERE)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.ConsultaRapida", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Pairs InDELETE_FROM output with InWHERE output. For SQL Server, the same USE prefix is added
    ''' as in the other Consulta* methods.
    ''' </summary>
    Public Shared Function ConsultaEliminacion(ByVal sInDELETE_FROM As String, _
                                             ByVal sInWHERE As String)
        Try
            Dim sFormatoConsulta As String = "{0} {1}"
            If BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer Then
                sFormatoConsulta = "USE " & BaseDatos.ConexionActual.Catalogo & " " & sFormatoConsulta
            End If
            Return String.Format(sFormatoConsulta, _
                                 sInDELETE_FROM, _
                                 sInWHERE)

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "GeneradorSQL.ConsultaEliminacion", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' A Nothing value comes back as Nothing, and every other value has each single quote doubled.
    ''' For example, It's becomes It''s.
    ''' </summary>
    Private Shared Function DuplicarComillas(ByVal sValor As String) As String
        If sValor Is Nothing Then Return Nothing
        Return sValor.Replace("'", "''")
    End Function

End Class
End Namespace
