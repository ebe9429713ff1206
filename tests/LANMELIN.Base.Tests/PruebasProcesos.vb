Imports System.IO
Imports System.Threading

''' <summary>
''' Background tasks, the schema file of a migration and the settings file of a data source.
''' </summary>
Public Class PruebasProcesos

    ''' <summary>
    ''' Checks that lanmelinProceso runs its tasks in the order they were added, reports each task's
    ''' status through EstadoCambio, and raises Termino once at the end.
    ''' </summary>
    <Fact>
    Public Sub TareasCorrenEnOrdenYAvisanSuEstado()
        Dim oProceso As New lanmelinProceso
        Dim lOrden As New List(Of String)
        Dim lEstados As New List(Of String)
        Dim oFin As New ManualResetEvent(False)
        ' The handler reads oProceso.Estado at the moment the event fires, so every status change
        ' is recorded. The SyncLock guards lEstados in case the event is raised from a task's
        ' thread.
        AddHandler oProceso.EstadoCambio, Sub()
                                              SyncLock lEstados
                                                  lEstados.Add(oProceso.Estado)
                                              End SyncLock
                                          End Sub
        ' Termino sets oFin, so the test waits for the end instead of sleeping. WaitOne with a
        ' 10-second limit makes a stalled process fail the test rather than hang it.
        AddHandler oProceso.Termino, Sub() oFin.Set()
        For Each sNombre In {"uno", "dos"}
            ' AgregarTarea wraps the thread and returns the lanmelinTarea. The thread receives
            ' that task as its argument, which is why o is cast back to lanmelinTarea.
            Dim oTarea As lanmelinTarea = oProceso.AgregarTarea(New Thread(Sub(o As Object)
                                                                               Dim t As lanmelinTarea = o
                                                                               ' Setting the task's Estado is what produces the
                                                                               ' "tarea uno" and "tarea dos" values later read from
                                                                               ' oProceso.Estado.
                                                                               t.Estado = "tarea " & t.ObtenerParametroValor("Nombre")
                                                                               lOrden.Add(t.ObtenerParametroValor("Nombre"))
                                                                           End Sub))
            ' The parameter is attached after AgregarTarea but before EjecutarProceso, and the
            ' thread only reads it once it runs.
            oTarea.AgregarParametro("Nombre", sNombre)
        Next
        oProceso.EjecutarProceso()
        Assert.True(oFin.WaitOne(10000))
        Assert.Equal({"uno", "dos"}, lOrden)
        ' Empty and repeated states are dropped, so the check only requires each task's status
        ' once, in task order.
        Assert.Equal({"tarea uno", "tarea dos"}, lEstados.Where(Function(s) s <> "").Distinct)
        ' The final state reported is empty, because the process clears Estado when it finishes.
        Assert.Equal("", lEstados.Last)
        Assert.True(oProceso.Terminado)
        Assert.False(oProceso.EnEjecucion)
    End Sub

    ''' <summary>
    ''' A second value under the same name does not replace the first. An unknown name gives
    ''' Nothing. ObtenerParametros starts with the owning process.
    ''' </summary>
    <Fact>
    Public Sub TareaEntregaSusParametrosYFallaSiSuHiloYaCorrio()
        Dim oProceso As New lanmelinProceso
        Dim oHilo As New Thread(Sub(o As Object)
                                End Sub) With {.Name = "Hilo1"}
        Dim oTarea As lanmelinTarea = oProceso.AgregarTarea(oHilo)
        oTarea.AgregarParametro("Archivo", "a.txt")
        oTarea.AgregarParametro("Archivo", "b.txt")
        Assert.Equal("a.txt", oTarea.ObtenerParametroValor("Archivo"))
        Assert.Null(oTarea.ObtenerParametroValor("Otro"))
        Dim aParametros As Object() = oTarea.ObtenerParametros()
        Assert.Same(oProceso, aParametros(0))
        ' The length is 3 with the process plus the two Archivo entries, so the duplicate still
        ' occupies a slot.
        Assert.Equal(3, aParametros.Length)
        ' Starting and joining the thread directly leaves it finished, so Ejecutar cannot start it
        ' again. The error carries "pn: " plus the thread's name.
        oHilo.Start()
        oHilo.Join()
        Dim ex = Assert.Throws(Of rtExcepcion)(Sub() oTarea.Ejecutar())
        Assert.Equal("pn: Hilo1", ex.MensajeExtra)
    End Sub

    <Fact>
    Public Sub MigracionSeGuardaYSeLeeDeNuevo()
        Dim oMigracion As New bdMigracion
        Dim oTabla As New bdTabla With {.Nombre = "Clientes"}
        oTabla.Columnas.Add(New bdColumna With {.Nombre = "ID", .Tipo = 3, .EsAutoNumerico = True, .Tamaño = 4, .ValorPrederminado = "0", .Descripcion = "Clave"})
        oTabla.Columnas.Add(New bdColumna With {.Nombre = "RFC", .Tipo = 202, .Tamaño = 13, .ValorPrederminado = "", .Descripcion = "R.F.C."})
        Dim oIndice As New bdIndice With {.Nombre = "PK", .ClavePrimaria = True}
        oIndice.Columnas.AddRange({"ID", "RFC"})
        oTabla.Indices.Add(oIndice)
        oMigracion.Tablas.Add(oTabla)
        oMigracion.Consultas.Add(New bdConsulta With {.Nombre = "vwClientes", .IsStored = True, .Comando = "SELECT * FROM Clientes WHERE ID > 0"})
        ' GetTempFileName creates an empty file, which Guardar then fills.
        Dim sArchivo As String = Path.GetTempFileName()
        Try
            oMigracion.Guardar(sArchivo)
            ' The saved text carries a header naming the library and its version.
            Assert.Contains("LANMELIN.Base v", File.ReadAllText(sArchivo))
            Dim oLeida As New bdMigracion(sArchivo)
            Dim oTablaLeida As bdTabla = oLeida.Tablas.Single
            Assert.Equal("Clientes", oTablaLeida.Nombre)
            ' Each column is flattened to a pipe-joined string, so the empty default value of RFC
            ' reads back as empty and gives "||".
            Assert.Equal({"ID|3|True|4|0|Clave", "RFC|202|False|13||R.F.C."},
                         oTablaLeida.Columnas.Select(Function(c) String.Join("|", c.Nombre, c.Tipo, c.EsAutoNumerico, c.Tamaño, c.ValorPrederminado, c.Descripcion)))
            Dim oIndiceLeido As bdIndice = oTablaLeida.Indices.Single
            Assert.Equal(("PK", True, "ID,RFC"), (oIndiceLeido.Nombre, oIndiceLeido.ClavePrimaria, String.Join(",", oIndiceLeido.Columnas)))
            Dim oConsulta As bdConsulta = oLeida.Consultas.Single
            Assert.Equal(("vwClientes", True, "SELECT * FROM Clientes WHERE ID > 0"), (oConsulta.Nombre, oConsulta.IsStored, oConsulta.Comando))
        Finally
            File.Delete(sArchivo)
        End Try
        ' Once the file is deleted, reading it fails with a plain Exception whose message starts
        ' with "Migración: ".
        Assert.StartsWith("Migración: ", Assert.Throws(Of Exception)(Function() New bdMigracion(sArchivo)).Message)
    End Sub

    <Fact>
    Public Sub OrigenDeDatosSeGuardaEnXmlYSeLeeDeNuevo()
        Dim oOrigen As New rtAppDataSource With {.DataSourceID = 7, .DataSourceTypeID = rtAppDataSource.DataSourceType.MSSQLServer,
                                                 .DataSource = "srv", .Catalog = "db", .User = "u", .Password = "p"}
        Dim xmlDocumento As New Xml.XmlDocument
        ' AgregarElementoXML writes the source into the document, and the constructor taking a
        ' path reads it back from the saved file.
        oOrigen.AgregarElementoXML(xmlDocumento)
        Dim sArchivo As String = Path.GetTempFileName()
        Try
            xmlDocumento.Save(sArchivo)
            Dim oLeido As New rtAppDataSource(sArchivo)
            ' DataSourceID is compared as 7L because both tuples must have the same element types.
            Assert.Equal((7L, rtAppDataSource.DataSourceType.MSSQLServer, "srv", "db", "u", "p"),
                         (oLeido.DataSourceID, oLeido.DataSourceTypeID, oLeido.DataSource, oLeido.Catalog, oLeido.User, oLeido.Password))
        Finally
            File.Delete(sArchivo)
        End Try
    End Sub

End Class
