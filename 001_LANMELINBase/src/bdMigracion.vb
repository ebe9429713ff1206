' Saves and restores a description of a database schema as an XML file: tables with their columns
' and indexes, plus named queries. The bdColumna, bdConsulta and bdIndice classes hold plain
' values, and bdMigracion owns the lists of tables and queries. Guardar walks those lists and
' writes one element per item under a Migracion root. The file constructor runs CargarArchivo,
' which reads the same element and attribute names back into fresh lists. A rename in one method
' must be matched in the other, or the loaded lists come back empty or blank.
Imports System.Xml
Imports System.Text

Public Class bdColumna
    Public Property Nombre As String
    Public Property EsAutoNumerico As Boolean
    Public Property Tipo As Short
    Public Property Tamaño As Integer
    ''' <summary>
    ''' Declared as Object but saved as an attribute string and loaded back as a String, so a
    ''' numeric default round-trips as text.
    ''' </summary>
    Public Property ValorPrederminado As Object
    Public Property Descripcion As String
End Class

Public Class bdConsulta
    Public Property Nombre As String
    Public Property Comando As String
    Public Property IsStored As Boolean
End Class

Public Class bdIndice
#Region "Propiedades Públicas"
    Public Property Nombre As String
    Public Property ClavePrimaria As Boolean
    ''' <summary>
    ''' Kept in order, so a composite index keeps its column sequence across a save and load.
    ''' </summary>
    Public Property Columnas As List(Of String)
#End Region
#Region "Construtores de Clases"
    Public Sub New()
        Columnas = New List(Of String)
    End Sub
#End Region
End Class

Public Class bdMigracion
#Region "Propiedades Públicas"
    Public Property Tablas As List(Of bdTabla)
    Public Property Consultas As List(Of bdConsulta)
    Private _Archivo As String
    Public ReadOnly Property Archivo() As String
        Get
            Return _Archivo
        End Get
    End Property
#End Region
#Region "Constructores de Clase"
    Public Sub New()
        Tablas = New List(Of bdTabla)
        Consultas = New List(Of bdConsulta)
    End Sub
    ''' <summary>
    ''' The lists are created before CargarArchivo runs because loading appends to them. Any
    ''' failure, including a non-numeric Tipo or Tamaño, is rethrown with a "Migración: " prefix on
    ''' its message.
    ''' </summary>
    Public Sub New(sArchivo As String)
        Try
            Tablas = New List(Of bdTabla)
            Consultas = New List(Of bdConsulta)
            _Archivo = sArchivo
            CargarArchivo(_Archivo)
        Catch ex As Exception
            Throw New Exception("Migración: " & ex.Message)
        End Try
    End Sub
#End Region
#Region "Métodos Públicos"
    ''' <summary>
    ''' Guardar el archivo de migración en la ruta especificada
    ''' </summary>
    ''' <param name="sArchivo"></param>
    ''' <remarks></remarks>
    Public Sub Guardar(sArchivo As String)
        Dim xw As XmlTextWriter = Nothing
        Try
            ' The path is stored before the writer opens, so Archivo reports the new path even if
            ' writing then fails.
            _Archivo = sArchivo
            ' Given a path, XmlTextWriter creates or overwrites the file, and Encoding.UTF8 makes
            ' it start with a byte order mark.
            xw = New XmlTextWriter(Archivo, System.Text.Encoding.UTF8)
            xw.Formatting = Formatting.Indented
            xw.WriteStartDocument(False)
            xw.WriteComment("Archivo auto generado")
            ' The version is read as Application.Info reads it: a host has no WPF Application of this
            ' library.
            xw.WriteComment("LANMELIN.Base v" & New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly()).Version.ToString)
            xw.WriteStartElement("Migracion")
            For Each d As bdTabla In Tablas
                xw.WriteStartElement("Tabla")
                xw.WriteAttributeString("Nombre", d.Nombre)
                For Each c As bdColumna In d.Columnas
                    xw.WriteStartElement("Columna")
                    xw.WriteAttributeString("Nombre", c.Nombre)
                    ' Short, Boolean and Integer values are converted to text implicitly here,
                    ' with Booleans written as True or False, which the loader converts back.
                    xw.WriteAttributeString("Tipo", c.Tipo)
                    xw.WriteAttributeString("EsAutoNumerico", c.EsAutoNumerico)
                    xw.WriteAttributeString("Tamaño", c.Tamaño)
                    xw.WriteAttributeString("ValorPredeterminado", c.ValorPrederminado)
                    ' The description is the element's only text content, so InnerText recovers it
                    ' on load.
                    xw.WriteString(c.Descripcion)
                    xw.WriteEndElement()
                Next
                For Each i As bdIndice In d.Indices
                    xw.WriteStartElement("Indice")
                    xw.WriteAttributeString("Nombre", i.Nombre)
                    xw.WriteAttributeString("ClavePrimaria", i.ClavePrimaria)
                    For Each ic As String In i.Columnas
                        xw.WriteStartElement("ColumnaIndice")
                        xw.WriteAttributeString("Nombre", ic)
                        xw.WriteEndElement()
                    Next
                    xw.WriteEndElement()
                Next
                xw.WriteEndElement()
            Next
            For Each c As bdConsulta In Consultas
                xw.WriteStartElement("Consulta")
                xw.WriteAttributeString("Nombre", c.Nombre)
                ' The attribute name Alamcenado must match the one CargarArchivo reads.
                xw.WriteAttributeString("Alamcenado", c.IsStored)
                xw.WriteString(c.Comando)
                xw.WriteEndElement()
            Next
            xw.WriteEndElement()
            xw.Flush()
        Catch ex As Exception
            Throw New Exception("Guardar Migración: " & ex.Message)
        Finally
            ' The file is closed whether or not writing failed.
            If xw IsNot Nothing Then xw.Close()
        End Try
    End Sub
#End Region
#Region "Métodos Privados"
    ''' <summary>
    ''' Reads back what Guardar writes: tables with their columns and indexes, then the queries.
    ''' </summary>
    Private Sub CargarArchivo(sArchivo As String)
        Dim xdMigracion As New XmlDocument
        xdMigracion.Load(sArchivo)
        ' SelectNodes with a bare name matches only direct children of the root, so Tabla elements
        ' nested deeper are ignored.
        For Each xeTabla As XmlElement In xdMigracion.DocumentElement.SelectNodes("Tabla")
            Dim d As New bdTabla With {.Nombre = xeTabla.GetAttribute("Nombre")}
            For Each xeColumna As XmlElement In xeTabla.SelectNodes("Columna")
                ' GetAttribute returns text, and the assignments into Tipo, EsAutoNumerico and
                ' Tamaño rely on implicit conversion. A value that cannot convert throws and
                ' aborts the whole load.
                d.Columnas.Add(New bdColumna With {.Nombre = xeColumna.GetAttribute("Nombre"),
                                                   .Tipo = xeColumna.GetAttribute("Tipo"),
                                                   .EsAutoNumerico = xeColumna.GetAttribute("EsAutoNumerico"),
                                                   .Tamaño = xeColumna.GetAttribute("Tamaño"),
                                                   .ValorPrederminado = xeColumna.GetAttribute("ValorPredeterminado"),
                                                   .Descripcion = xeColumna.InnerText})
            Next
            For Each xeIndice As XmlElement In xeTabla.SelectNodes("Indice")
                Dim i As New bdIndice With {.Nombre = xeIndice.GetAttribute("Nombre"),
                                            .ClavePrimaria = xeIndice.GetAttribute("ClavePrimaria")}
                For Each xeColumnaIndice As XmlElement In xeIndice.SelectNodes("ColumnaIndice")
                    i.Columnas.Add(xeColumnaIndice.GetAttribute("Nombre"))
                Next
                d.Indices.Add(i)
            Next
            Tablas.Add(d)
        Next
        ' Queries are read after all tables, mirroring the write order. As direct children of the
        ' root they would be found in any position among the Tabla elements.
        For Each xeConsulta As XmlElement In xdMigracion.DocumentElement.SelectNodes("Consulta")
            Consultas.Add(New bdConsulta With {.Nombre = xeConsulta.GetAttribute("Nombre"),
                                               .IsStored = xeConsulta.GetAttribute("Alamcenado"),
                                               .Comando = xeConsulta.InnerText})
        Next
    End Sub
#End Region
End Class
