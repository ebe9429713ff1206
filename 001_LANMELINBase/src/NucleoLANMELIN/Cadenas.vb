Imports System.IO
Imports System.Text

Namespace NucleoLANMELIN
    ''' <summary>
    ''' Utilidades comunes para el manejo de variables tipo cadena.
    ''' </summary>
    ''' <remarks>Esta clase concentra funciones para el manejo de variables tipo cadena.
    ''' Logrando de esta manera que se puedan utilizar en otros proyectos de software.</remarks>
    Public Class Cadenas
#Region "Variables a Nivel de Clase"
#End Region
#Region "Funciones a Nivel de Clase"
        ''' <summary>
        ''' Proporciona un R.F.C. formateado.
        ''' </summary>
        ''' <param name="sRFC">Cadena que representa un R.F.C. de una persona.</param>
        ''' <returns>Cadena que representa un R.F.C. en mayusculas y sin espacios.</returns>
        ''' <remarks>Esta función se utiliza para limpiar espacios y poner en mayusculas, los R.F.C. que capturan los usuarios.</remarks>
        Public Shared Function RFC(sRFC As String) As String
            Try

                Dim dRFC As String = Replace(sRFC, "-", "")
                dRFC = Replace(dRFC, " ", "")

                Return UCase(dRFC)
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.RFC", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona nombre de persona o razón social formateado.
        ''' </summary>
        ''' <param name="sRazonSocial">Cadena que representa una razón social o nombre de persona física</param>
        ''' <returns>Cadena que representa una razon social o nombre sin comas ni puntos.</returns>
        ''' <remarks>Esta función se utiliza para evitar caracteres especiales en razones sociales y nombres de personas físicas.</remarks>
        Public Shared Function RazonSocial(sRazonSocial As String) As String
            Try
                Dim dRazonSocial As String = Replace(sRazonSocial, ",", "")
                dRazonSocial = Replace(dRazonSocial, ".", "")

                Return dRazonSocial
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.RazonSocial", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena sin espacios.
        ''' </summary>
        ''' <param name="sCadena">Cadena que puede contener varios espacios en blanco.</param>
        ''' <returns>Cadena sin espacios.</returns>
        ''' <remarks>Esta función se utiliza para limpiar espacios que puedan venir en cadenas de texto.</remarks>
        Public Shared Function SinEspacios(sCadena As String) As String
            Try

                Dim dCadena As String = Replace(sCadena, " ", "")

                Return dCadena
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.SinEspacios", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena sin espacios al inicio y al final.
        ''' </summary>
        ''' <param name="sCadena">Cadena que posiblemente contiene espacios al inicio y al final de la misma.</param>
        ''' <returns>Cadena sin espacios al inicio y al final.</returns>
        ''' <remarks>Esta función se utiliza para limpiar espacios que pudiesen venir en cadenas de texto.</remarks>
        Public Shared Function SinEspaciosAD(sCadena As String) As String
            Try

                Dim dCadena As String = sCadena
                While Left(dCadena, 1) = " "
                    dCadena = Right(dCadena, dCadena.Length - 1)
                End While

                While Right(dCadena, 1) = " "
                    dCadena = Left(dCadena, dCadena.Length - 1)
                End While

                Return dCadena
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.SinEspaciosAD", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena sin saltos de linea (\r\n).
        ''' </summary>
        ''' <param name="sCadena">Cadena de texto que contiene saltos de linea.</param>
        ''' <returns>Cadena sin saltos de linea (\r\n).</returns>
        ''' <remarks>Esta función se utiliza para limpiar saltos de linea en textos largos.</remarks>
        Public Shared Function SinSaltos(sCadena As String) As String
            Try

                Dim dCadena As String = Replace(sCadena, vbCrLf, "")

                Return dCadena
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.SinSaltos", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena encerrada entre comillas simples (').
        ''' </summary>
        ''' <param name="sCadena">Cadena de texto que necesita ser encerrada entre comillas simples.</param>
        ''' <returns>Cadena encerrada entre comillas simples.</returns>
        ''' <remarks>Esta función se utiliza para integrar valores de tipo Cadena, a una consulta SQL.</remarks>
        Public Shared Function CadenaComillaSimple(sCadena As String) As String
            Try
                CadenaComillaSimple = String.Format("'{0}'", Replace(sCadena, "'", "''"))
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.CadenaComillas", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena entrecomillada.
        ''' </summary>
        ''' <param name="sCadena">Cadena que queremos que quede entrecomillada.</param>
        ''' <returns>Cadena entre comillas.</returns>
        ''' <remarks>Esta función parte del supuesto de que se tiene un texto largo o con saltos de linea,
        ''' cuyo resultado se utilizara como un ejemplo, y por ende, debe entrecomillarse, esta función le agrega las
        ''' comillas al texto recibido.</remarks>
        Public Shared Function CadenaComillas(sCadena As String) As String
            Try
                CadenaComillas = String.Format("""{0}""", sCadena)
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.CadenaComillas", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena entre corchetes.
        ''' </summary>
        ''' <param name="sCadena">Cadena que queremos que quede entre corchetes.</param>
        ''' <returns>Cadena entre corchetes.</returns>
        ''' <remarks>Esta función parte del supuesto de que se tiene un texto en el cual, se requiere instruccionar al usuario del sistema, 
        ''' se utiliza para indicar una conversión con una elipsis.</remarks>
        Public Shared Function CadenaCorchetes(sCadena As String) As String
            Try
                CadenaCorchetes = String.Format("[{0}]", sCadena)
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.CadenaCorchetes", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona un valor de tipo lógico, asegurando que no sea nula ni vacía dicha variable.
        ''' </summary>
        ''' <param name="oValor">Variable que posiblemente no contiene un valor valido.</param>
        ''' <returns>Valor de tipo lógico.</returns>
        ''' <remarks>Esta función se utiliza para asegurar que un valor de tipo Object sea Lógico.</remarks>
        Public Shared Function LogicoValido(oValor As Object) As Boolean
            Try
                'La variable debe tener un valor, puede ser ignorada la comprobación de tipo.
                'Nothing
                If IsNothing(oValor) Then Return False
                'Comprobando que no tenga null
                If IsDBNull(oValor) Then Return False
                'Es una cadena vacia:
                If SinEspacios(oValor) = "" Then Return False
                'Puede ser una cadena
                If UCase(SinEspaciosAD(oValor)) = "TRUE" Then Return True
                If UCase(SinEspaciosAD(oValor)) = "VERDADERO" Then Return True
                'Puede ser un valor lógico
                If TypeOf (oValor) Is Boolean Then
                    If oValor = True Then Return True
                End If
                'Puede ser un valor numerico
                If IsNumeric(oValor) Then
                    If oValor = 1 Then Return True
                End If
                If IsNumeric(oValor) Then
                    If oValor = -1 Then Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Proporciona un valor numérico, asegurando que no sea una cadena ni vacía dicha variable.
        ''' </summary>
        ''' <param name="oValor">Variable que probablemente contiene un número.</param>
        ''' <returns>Valor de tipo numérico.</returns>
        ''' <remarks>Esta función se utiliza para asegurar que un valor de tipo Object sea numérico.</remarks>
        Public Shared Function NumeroValido(oValor As Object) As Double
            Try
                'La variable debe tener un valor, puede ser ignorada la comprobación de tipo.
                'Nothing
                If IsNothing(oValor) Then Return 0
                'Comprobando que no tenga null
                If IsDBNull(oValor) Then Return 0
                NumeroValido = Val(SinEspaciosAD(oValor))
            Catch ex As Exception
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Proporciona un valor de tipo fecha.
        ''' </summary>
        ''' <param name="oValor">Valor que se quiere comprobar, si realmente es una fecha.</param>
        ''' <returns>Valor de tipo fecha.</returns>
        ''' <remarks>Esta función se utiliza para asegurarse de capturar un valor de tipo fecha,
        ''' que pudiesen o no venir explicitamente definidos como tales.</remarks>
        Public Shared Function FechaValido(oValor As Object) As Date
            Try
                If IsDBNull(oValor) Then Return #12:00:00 AM#
                If IsNothing(oValor) Then Return Now

                If oValor.ToString = "" Then Return Now
                If Not IsDate(oValor) Then Return Now

                Return CDate(oValor)
            Catch ex As Exception
                Return Now
            End Try
        End Function
        ''' <summary>
        ''' Proporciona un valor de tipo fecha valido para pasar a una base de datos.
        ''' </summary>
        ''' <param name="oValor">Valor que se quiere comprobar, si es realmente un valor de tipo fecha.</param>
        ''' <returns>Fecha o Nothing</returns>
        ''' <remarks>Esta función se utiliza para trabajar con los Parameters de un objeto comando de ADO.NET,
        ''' aseguraandose de que el objeto fecha a pasar, sea de tipo fecha valido, y en el caso de no serlo, 
        ''' manda un valor Nothing a la entrada del Query.</remarks>
        Public Shared Function FechaValidoBD(oValor As Object) As Object
            Try
                If Not IsDate(oValor) Then Return Nothing

                Return CDate(oValor)
            Catch ex As Exception
                Return Now
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena desde un archivo de tipo texto.
        ''' </summary>
        ''' <param name="sArchivo">Ruta local de un archivo para su lectura.</param>
        ''' <returns>Cadena leida desde un archivo de texto.</returns>
        ''' <remarks>Esta función se utiliza para leer archivos de texto.</remarks>
        Public Shared Function DesdeArchivo(sArchivo As String) As String
            Try
                If Not File.Exists(sArchivo) Then
                    Throw New Exception("No se encontro el archivo " & sArchivo & ".")
                End If

                Dim encArchivo As Encoding = Archivos.Codificacion(sArchivo)

                Dim lectorArchivo As StreamReader
                lectorArchivo = New StreamReader(sArchivo, encArchivo)
                Dim ArchivoTEXTO As String = lectorArchivo.ReadToEnd
                lectorArchivo.Close()

                Return ArchivoTEXTO
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.DesdeArchivo", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena óptima para su tratamiento.
        ''' </summary>
        ''' <param name="dtDatos">Datos leeidos desde una consulta.</param>
        ''' <param name="sPlantilla">Plantilla de impresión con etiquetas que serán sustituidas por valores de consulta (Ejemplo: [ZONA]).</param>
        ''' <returns>Cadena con valores de consulta que sustituyeron etiquetas en la plantilla de impresión.</returns>
        ''' <remarks>Esta funcón se utiliza para concentrar tablas que surgieron como resultado de una consulta SQL o bien,
        ''' la lectura de un procedimiento almacenado. Y la normalización, de los datos recuperados, mediante una plantilla
        ''' de salida. Como cuando se requiere presentar la información mediante objetos visuales.</remarks>
        Public Shared Function ReemplazarConsulta(dtDatos As DataTable, sPlantilla As String) As String
            Try
                If dtDatos.Rows.Count < 1 Then Return ""
                Dim sResultado As String = sPlantilla

                For Each Col As DataColumn In dtDatos.Columns
                    sResultado = sResultado.Replace("[" & Col.ColumnName & "]",
                        dtDatos.Rows(0).Item(Col.ColumnName).ToString)
                Next

                Return sResultado
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.ReemplazarConsulta", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena francamente reemplazada mediante los valores de una consulta SQL.
        ''' </summary>
        ''' <param name="dtDatos">Datos leidos desde una consulta SQL.</param>
        ''' <param name="sPlantilla">Plantilla en la cual están presentes variables identificadas con corchetes (Ejemplo: [ZONA])</param>
        ''' <returns>Retorna cadena final sustituida por las lecturas de la consulta SQL.</returns>
        ''' <remarks>Esta función requiere que los corchetes sean reservados para la función esta.
        ''' Por tanto, no hay que encerrar entre corchetes los valores de una consulta.</remarks>
        Public Shared Function ReemplazarConsultaDetalle(dtDatos As DataTable, sPlantilla As String)
            Try
                If dtDatos.Rows.Count < 1 Then Return ""

                Dim ArchivoTEXTO As String = ""

                For Each DR As DataRow In dtDatos.Rows
                    Dim ArchivoPartialTEXTO As String = sPlantilla
                    For Each Col As DataColumn In dtDatos.Columns
                        ArchivoPartialTEXTO = ArchivoPartialTEXTO.Replace("[" & Col.ColumnName & "]",
                            DR.Item(Col.ColumnName).ToString)
                    Next
                    ArchivoTEXTO &= vbCrLf & ArchivoPartialTEXTO
                Next

                Return ArchivoTEXTO
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.ReemplazarConsultaDetalle", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena, a partir de una plantilla y los atributos de un archivo en formato XML.
        ''' </summary>
        ''' <param name="sArchivo">Archivo XML local, el cual será analizado por sus valores.</param>
        ''' <param name="sPlantilla">Plantilla de datos a inyectar con valores de un archivo XML.</param>
        ''' <returns>Retorna cadena con corchetes sustituidos por valores de archivo XML.</returns>
        ''' <remarks>Esta función se utiliza para generar sintaxis SQL a partir de una plantilla, 
        ''' toma los valores de un archivo en formato XML (mediante el programador de Scripts).</remarks>
        Public Shared Function ReemplazarXML(sArchivo As String, sPlantilla As String) As String
            Try
                ReemplazarXML = sPlantilla
                If File.Exists(sArchivo) Then
                    Dim Elementos As New List(Of String)
                    Dim document As New Xml.XmlTextReader(sArchivo)
                    While document.Read
                        Select Case document.NodeType
                            Case Xml.XmlNodeType.Element
                                Elementos.Add(document.Name)
                        End Select
                    End While
                    document.Close()
                    Dim archivoXML As New Xml.XmlDocument
                    archivoXML.Load(sArchivo)
                    For Each Elemento As String In Elementos
                        For Each Atributos As Xml.XmlAttribute In archivoXML.GetElementsByTagName(Elemento)(0).Attributes
                            ReemplazarXML = ReemplazarXML.Replace("[" & Elemento & "." & Atributos.Name & "]", Atributos.Value)
                        Next
                    Next
                End If
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.ReemplazarXML", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena, a partir de una plantilla y los atributos de un archivo XML.
        ''' </summary>
        ''' <param name="sArchivo">Archivo XML local, el cual será analizado por sus valores.</param>
        ''' <param name="sNodoPadre">Nodo padre del cual cuelgan los nodos hijo a considerar.</param>
        ''' <param name="sNodo">Nodo hijo que se inyectarán en el archivo de destino.</param>
        ''' <param name="sPlantilla">Plantilla con etiquetas identificadas por corchetes.</param>
        ''' <param name="bMostrar">Mostrar(Verdadero) o no(Falso) dicho nodo, además de considerar sus hijos.</param>
        ''' <returns></returns>
        ''' <remarks>Esta función se utiliza para interpretar arbores de archivos de metadatos, y con estos 
        ''' armar sintaxis de creación de las estructuras establecidas de archivos origen.</remarks>
        Public Shared Function ReemplazarXMLDetalle(sArchivo As String, sNodoPadre As String, sNodo As String, sPlantilla As String, Optional ByVal bMostrar As Boolean = True) As String
            Try
                ReemplazarXMLDetalle = ""
                If bMostrar Then
                    If File.Exists(sArchivo) Then
                        Dim archivoXML As New Xml.XmlDocument
                        archivoXML.Load(sArchivo)
                        Dim NodoPadre As Xml.XmlElement = archivoXML.GetElementsByTagName(sNodoPadre)(0)
                        ' One copy of the template per child node, filled with its own attributes.
                        For Each NodoHijo As Xml.XmlElement In NodoPadre.GetElementsByTagName(sNodo)
                            Dim NodoPlantilla As String = sPlantilla
                            For Each Atributo As Xml.XmlAttribute In NodoHijo.Attributes
                                NodoPlantilla = NodoPlantilla.Replace("[" & sNodo & "." & Atributo.Name & "]", Atributo.Value)
                            Next
                            ReemplazarXMLDetalle &= vbCrLf & NodoPlantilla
                        Next
                        Dim Elementos As New List(Of String)
                        Dim document As New Xml.XmlTextReader(sArchivo)
                        While document.Read
                            Select Case document.NodeType
                                Case Xml.XmlNodeType.Element
                                    Elementos.Add(document.Name)
                            End Select
                        End While
                        document.Close()
                        Dim XmlAtributos As New Xml.XmlDocument
                        XmlAtributos.Load(sArchivo)
                        For Each Elemento As String In Elementos
                            ' Tags left over take the first element of their name, as in ReemplazarXML.
                            For Each Atributos As Xml.XmlAttribute In XmlAtributos.GetElementsByTagName(Elemento)(0).Attributes
                                ReemplazarXMLDetalle = ReemplazarXMLDetalle.Replace("[" & Elemento & "." & Atributos.Name & "]", Atributos.Value)
                            Next
                        Next
                    End If
                End If
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.ReemplazarXMLDetalle", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Despliega un valor de tipo cadena con un formato de visualización óptimo.
        ''' </summary>
        ''' <param name="sCadena">Cadena a desplegar.</param>
        ''' <remarks>Este método despliega un valor de tipo cadena con un formato de visualización óptimo,
        ''' para su lectura en pantalla. Esta función se utiliza para la visualización de resultados tipo
        ''' cadena, que pudiesen llegar a ser muy grandes, como el caso de formulas en SQL Server.</remarks>
        Public Shared Sub Mostrar(sCadena As String)
            Try

                Dim CadenasMostrar As New vnaCadenasMostrar
                CadenasMostrar.Datos = sCadena
                CadenasMostrar.ShowDialog()
            Catch ex As Exception
                Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.Mostrar", False, Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' Proporciona una cadena desde un valor entrante, encriptado desde este bloque de código.
        ''' </summary>
        ''' <param name="Input">Cadena que se quiere encriptar.</param>
        ''' <returns>Cadena encriptada bajo la cripto de la clase.</returns>
        ''' <remarks>Esta función se utiliza para nublar contraseñas escritas para el repositorio de metadata.
        ''' En dicho repositorio no existe la necesidad de almacenar contraseñas desencriptables, por tanto, se han
        ''' utilizado procesamientos de este tipo para esconderlas de la vista de terceros, y sólo el repositorio y el
        ''' Nucleo de C.A.I. tienen acceso a desencriptarlas.</remarks>
        Public Shared Function Encriptar(Input As String) As String
            Try
                Dim byKey() As Byte = System.Text.Encoding.ASCII.GetBytes("CAMBIAME")
                Dim IV() As Byte = Convert.FromBase64String("REPLACEWITHYOURBASE64ENCODEDKEY0")
                Dim inputByteArray() As Byte
                inputByteArray = System.Text.Encoding.UTF8.GetBytes(Input)
                Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
                des.Key = IV
                des.IV = byKey
                Encriptar = Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.Encriptar", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena desencriptada bajo el criterio de la Clase Cadenas.
        ''' </summary>
        ''' <param name="Input">Cadena que se quiere desencriptar.</param>
        ''' <returns>Cadena desencriptada bajo la cripto de la clase.</returns>
        ''' <remarks>Esta función se utiliza para develar contraseñas escritas para el repositorio de metadata,
        ''' para asegurar que se encripta de la misma manera, en dichas contraseñas a esconder. Destacando que dichas 
        ''' funciones solo deben utilizarse, cuando la conexión de datos se realiza contra el motor de SQL Server.</remarks>
        Public Shared Function Desencriptar(Input As String) As String
            Try
                Dim byKey() As Byte = System.Text.Encoding.ASCII.GetBytes("CAMBIAME")
                Dim IV() As Byte = Convert.FromBase64String("REPLACEWITHYOURBASE64ENCODEDKEY0")
                Dim inputByteArray() As Byte
                inputByteArray = Convert.FromBase64String(Input)
                Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
                des.Key = IV
                des.IV = byKey
                Desencriptar = System.Text.Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Cadenas.Desencriptar", False, Nothing, False)
            End Try
        End Function
#End Region
#Region "Funciones a Nivel de Instancia"
#End Region
#Region "Propiedades Publicas"
#End Region
#Region "Metodos Publicos"
#End Region
#Region "Metodos Privados"
#End Region
#Region "Constructor y Destructor"
#End Region
#Region "Eventos"
#End Region
    End Class
End Namespace
