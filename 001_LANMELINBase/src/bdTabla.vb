' Brings an ADOX table into line with a declared list of columns and indices. Procesar opens the
' catalog on the current connection and looks up the table by Nombre. It then walks Columnas and
' Indices, so both lists must be filled before it is called. Existing columns only get their
' description and default refreshed, while missing ones are created and appended. Every declared
' index is appended as a new index.
Imports LANMELIN.Base.NucleoBaseDatos

Public Class bdTabla

#Region " PROPIEDADES "

    Public Property Nombre As String

    Public Property Columnas As New List(Of bdColumna)

    Public Property Indices As New List(Of bdIndice)

#End Region

#Region " PROPIEDADES PRIVADAS "

    ''' <summary>
    ''' Late-bound ADOX table set by Procesar; the private steps read it, so they only work after
    ''' that lookup.
    ''' </summary>
    Private TablaADOX As Object

#End Region

#Region " METODOS "

    Public Sub Procesar()
        ' The table is opened from an ADOX catalog on the current connection, as
        ' ConexionBaseDatos opens its schema catalog.
        Dim oCatalogo As Object = CreateObject("ADOX.Catalog")
        oCatalogo.ActiveConnection = BaseDatos.ConexionActual.CadenaConexion
        ' Nombre must name a table that already exists in the catalog, because nothing here
        ' creates the table.
        TablaADOX = oCatalogo.Tables(Nombre)
        ProcesarColumnas()
        ' Columns go first so that an index can name a column appended in the same pass.
        ProcesarIndices()
    End Sub

    Private Sub ProcesarColumnas()
        For Each oColumna As bdColumna In Columnas
            ' Existence is checked through the connection, not through the ADOX column collection.
            If BaseDatos.ConexionActual.ColumnaTablaExiste(Nombre, oColumna.Nombre) Then
                Dim OldCampo As Object = TablaADOX.Columns.Item(oColumna.Nombre)
                OldCampo.Properties("Description").Value = oColumna.Descripcion
                ' Defaults are stored as text, whatever the column type.
                OldCampo.Properties("Default").Value = CStr(oColumna.ValorPrederminado)
            Else
                Dim oNuevoCampo As Object = CreateObject("ADOX.Column")
                With oNuevoCampo
                    .Name = oColumna.Nombre
                    .Type = oColumna.Tipo
                    .DefinedSize = oColumna.Tamaño
                    ' The provider properties below exist only once the column belongs to the
                    ' table's catalog.
                    .ParentCatalog = TablaADOX.ParentCatalog
                    .Properties("AutoIncrement").Value = oColumna.EsAutoNumerico
                    .Properties("Description").Value = oColumna.Descripcion
                    .Properties("Default").Value = CStr(oColumna.ValorPrederminado)
                End With
                TablaADOX.Columns.Append(oNuevoCampo)
            End If
        Next
    End Sub

    Private Sub ProcesarIndices()
        For Each oIndice As bdIndice In Indices
            Dim oNuevoIndice As Object = CreateObject("ADOX.Index")
            With oNuevoIndice
                .Name = oIndice.Nombre
                .PrimaryKey = oIndice.ClavePrimaria
                For Each sColumna As String In oIndice.Columnas
                    .Columns.Append(sColumna)
                Next
            End With
            TablaADOX.Indexes.Append(oNuevoIndice)
        Next
    End Sub

    Private Function GetNewTableName() As String
        Dim sTabla As String = "rtNuevaTabla"
        Dim lIndice As Long = 1
        ' Counts up from 1 to the first free name: with rtNuevaTabla1 and rtNuevaTabla2 present,
        ' it returns rtNuevaTabla3.
        Do Until Not BaseDatos.ConexionActual.TablaExiste(sTabla & lIndice)
            lIndice += 1
        Loop
        Return sTabla & lIndice
    End Function


#End Region

End Class
