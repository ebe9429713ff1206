' A WPF capture window that builds its form from Aplicacion: one row control per non-detail
' control and, when the application is detailed, a DataGrid whose columns come from the detail
' controls, all bound to Aplicacion.TablaParametros. On Loaded it builds the title-bar menu, then
' Dibujar lays out rows and sizes the window, then Incrustar loads data and fills the table from
' the row controls. Dibujar must run before Incrustar, because Incrustar walks the children
' Dibujar creates. The configuration menu items open dialogs and then repeat Dibujar and
' Incrustar. Saving validates, sets clsMain.Cancelado to False and, outside debug mode, runs
' Guardar under a CargaVentana overlay that closes the window when it finishes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports LANMELIN.Base
Imports LANMELIN.Base.NucleoLANMELIN

Public Class CaptureWindow

#Region "Propiedades"

    Private _Titulo As String
    ''' <summary>
    ''' The setter prefixes the text it shows, so "Pedidos" appears as "LANMELIN - Pedidos". The
    ''' Loaded handler later writes ControlCaption straight into ucTitulo.Titulo without the prefix,
    ''' so a title set before Loaded is replaced.
    ''' </summary>
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(ByVal value As String)
            _Titulo = value
            ucTitulo.Titulo = "LANMELIN - " & _Titulo
        End Set
    End Property

    ''' <summary>
    ''' Widest indent seen across the row controls. Dibujar resets it to 0 and the LayoutUpdated
    ''' handler only ever raises it.
    ''' </summary>
    Private _Sangria As Double
    Private _Cancelado As Boolean
    Public ReadOnly Property Cancelado As Boolean
        Get
            Return _Cancelado
        End Get
    End Property

#End Region

#Region "Join"

    ''' <summary>
    ''' Menu items are created once with the window. WithEvents lets the Handles clauses below
    ''' receive their clicks, and CargarMenu arranges them into the menu tree.
    ''' </summary>
    Private WithEvents Menu As New ContextMenu
    Private WithEvents MenuOpcionAccesoFacil As New MenuItem With {.Header = "Configuración Acceso Fácil"}
    Private WithEvents MenuOpcionAplicacion As New MenuItem With {.Header = "Configuración aplicación"}
    Private WithEvents MenuOpcionAcerca As New MenuItem With {.Header = "Acerca de"}
    Private WithEvents SubMenuOpcionControles As New MenuItem With {.Header = "Controles"}
    Private WithEvents SubMenuOpcionFunciones As New MenuItem With {.Header = "Funciones"}
    Private WithEvents SubMenuOpcionParametros As New MenuItem With {.Header = "Párametros"}
    Private WithEvents SubMenuOpcionDatos As New MenuItem With {.Header = "Tablas de datos"}
    Private WithEvents SubMenuOpcionConexiones As New MenuItem With {.Header = "Conexiones Externas"}
    Private WithEvents SubMenuOpcionParametrosConsulta As New MenuItem With {.Header = "Párametros consulta"}
    ''' <summary>
    ''' Progress overlay. It is put on grdLienzo only when a save runs outside debug mode.
    ''' </summary>
    Private WithEvents ucCarga As New CargaVentana

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Inicialización"

    ''' <summary>
    ''' clsMain.Cancelado is set to True first, so any exit before a successful save counts as
    ''' cancelled. Menu, layout and data follow in that order. The icon and title come from
    ''' Aplicacion cast to xeEngRibbonControl; if that cast fails, the exception goes to
    ''' ProcesarExcepcion.
    ''' </summary>
    Private Sub vnaCaptura_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            'Valores iniciales por defecto
            clsMain.Cancelado = True

            'Iniciar menú
            CargarMenu()

            'Colocar controles
            Dibujar()

            'Incrustar datos del objeto.
            Incrustar()

            'Icono
            If CType(Aplicacion, xeEngRibbonControl).IconFile <> "" Then
                ucTitulo.IconoNombre = CType(Aplicacion, xeEngRibbonControl).IconFile
            End If
            'Título
            ucTitulo.Titulo = CType(Aplicacion, xeEngRibbonControl).ControlCaption & ""

        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.vnaCaptura_Loaded", True, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each layout pass raises _Sangria to the largest positive AnchoSangria met so far and assigns
    ''' it to each row control it reaches. For indents 40, 60 and 50, the first pass leaves 40, 60,
    ''' 60, and the next pass brings the first control up to 60. Exceptions here are swallowed
    ''' without being reported.
    ''' </summary>
    Private Sub vnaCaptura_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LayoutUpdated, MyBase.LayoutUpdated
        Try
            'Ajustar controles sangría en layout
            For Each ctl As UIElement In grdContenido.Children
                If TypeOf ctl Is ucControl Then

                    If CType(ctl, ucControl).AnchoSangria > 0 AndAlso CType(ctl, ucControl).AnchoSangria > _Sangria Then
                        _Sangria = CType(ctl, ucControl).AnchoSangria
                    End If

                    'Definir sangria de los controles
                    CType(ctl, ucControl).AnchoSangria = _Sangria

                    'Posicionar en el centro al terminar.
                    Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Event: Menu"

    ''' <summary>
    ''' The close button on the title bar counts as a cancel.
    ''' </summary>
    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        clsMain.Cancelado = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Dragging the title bar moves the window. DragMove needs the left button to be down, which
    ''' this event guarantees.
    ''' </summary>
    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Me.DragMove()
    End Sub

#End Region

#Region "Event: Botones"

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        clsMain.Cancelado = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both EjecutarValidacion and ValidarProceso must return True before anything is saved.
    ''' Cancelado becomes False before the save, so Guardar can set it back to True if a save
    ''' function fails. In debug mode the window closes without running Guardar.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnGuardar.Click
        Try
            'Ejecutar validación
            If Aplicacion.EjecutarValidacion() Then

                'Validar errores del proceso.
                If Aplicacion.ValidarProceso() Then

                    clsMain.Cancelado = False

                    'Evaluar si es depuración.
                    If Not Aplicacion.EsDepuracion Then
                        AddHandler ucCarga.Terminado, New CargaVentana.TerminadoEventHandler(AddressOf ucCarga_Termino)
                        grdLienzo.Children.Add(ucCarga)
                        ' The overlay runs the single method Guardar. Its Terminado event calls
                        ' ucCarga_Termino, which closes the window.
                        ucCarga.Ejecutar(New CargaVentana.Metodo() {New CargaVentana.Metodo(AddressOf Guardar)})
                    Else
                        Me.Close()
                    End If

                End If

            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.btnGuardar_Click", True, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Once the dialog closes, the rows are rebuilt and the data reloaded so the window shows the
    ''' state the dialog left.
    ''' </summary>
    Private Sub SubMenuOpcionControles_Click() Handles SubMenuOpcionControles.Click
        Try
            Dim vnaControles As New vnaControles
            vnaControles.ShowDialog()

            'Re dibujar
            Dibujar()

            'ReIncrustar datos del objeto.
            Incrustar()
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.SubMenuOpcionControles_Click", True, Nothing, False)
        End Try
    End Sub

    Private Sub SubMenuOpcionFunciones_Click() Handles SubMenuOpcionFunciones.Click
        Try
            Dim vnaFunciones As New vnaFunciones
            vnaFunciones.ShowDialog()

            ' The grid is rebound here, and Incrustar rebinds it again after CargarDatos.
            GridDetalle.ItemsSource = Aplicacion.TablaParametros.DefaultView

            'Re dibujar
            Dibujar()

            'ReIncrustar datos del objeto.
            Incrustar()
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.SubMenuOpcionFunciones_Click", True, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Failures here are reported under the same context name as SubMenuOpcionFunciones_Click.
    ''' </summary>
    Private Sub SubMenuOpcionDatos_Click() Handles SubMenuOpcionDatos.Click
        Try
            Dim vnaDatos As New vnaDatos
            vnaDatos.ShowDialog()

            'Re dibujar
            Dibujar()

            'ReIncrustar datos del objeto.
            Incrustar()
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.SubMenuOpcionFunciones_Click", True, Nothing, False)
        End Try
    End Sub

    Private Sub SubMenuOpcionParametros_Click() Handles SubMenuOpcionParametros.Click
        Try
            Dim vnaParametros As New vnaParametros
            vnaParametros.ShowDialog()

            'Re dibujar
            Dibujar()

            'ReIncrustar datos del objeto.
            Incrustar()
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.SubMenuOpcionParametros_Click", True, Nothing, False)
        End Try
    End Sub

    Private Sub SubMenuOpcionParametrosConsulta_Click() Handles SubMenuOpcionParametrosConsulta.Click
        Try
            ' Nothing happens when TablaParametros is Nothing. Otherwise the table is shown
            ' through Matrices.Mostrar and the grid is rebound to it.
            If Not IsNothing(Aplicacion.TablaParametros) Then
                Matrices.Mostrar(Aplicacion.TablaParametros.DefaultView)

                GridDetalle.ItemsSource = Aplicacion.TablaParametros.DefaultView
            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.SubMenuOpcionParametros_Click", True, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Name and version are read as Application.Info reads them, since inside the host there is
    ''' no WPF Application of this add-in.
    ''' </summary>
    Private Sub MenuOpcionAcerca_Click() Handles MenuOpcionAcerca.Click
        Try
            Dim Info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
            MsgBox(Info.Title & " v" & Info.Version.ToString, MsgBoxStyle.Information, MenuOpcionAcerca.Header)
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.MenuOpcionAcerca_Click", True, Nothing, False)
        End Try
    End Sub

    Private Sub SubMenuOpcionConexiones_Click() Handles SubMenuOpcionConexiones.Click
        Try
            ' Shows the table of data sources returned by rtAppDataSource.TablaOrigenesDatos.
            Matrices.Mostrar(rtAppDataSource.TablaOrigenesDatos().DefaultView)
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.SubMenuOpcionConexiones_Click", True, Nothing, False)
        End Try
    End Sub

#End Region

#Region "Event: Barra progreso"

    ''' <summary>
    ''' Closes once the overlay finishes. clsMain.Cancelado keeps the value Guardar left: False on
    ''' success, True on failure.
    ''' </summary>
    Private Sub ucCarga_Termino()
        Try
            Me.Close()
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.ucCarga_Termino", False, Nothing, False)
        End Try
    End Sub

#End Region

#Region "Menu"

    ''' <summary>
    ''' Builds a two-level tree. The submenus go under their two parents, and the parents and the
    ''' about item are separated by Separators. The finished menu is handed to the title control.
    ''' </summary>
    Private Sub CargarMenu()
        Try

            With MenuOpcionAccesoFacil
                'Menu Acceso facil
                .Items.Add(SubMenuOpcionControles)
                .Items.Add(SubMenuOpcionFunciones)
                .Items.Add(SubMenuOpcionParametros)
                .Items.Add(SubMenuOpcionDatos)
            End With

            'Menu Configuración
            With MenuOpcionAplicacion
                .Items.Add(SubMenuOpcionConexiones)
                .Items.Add(SubMenuOpcionParametrosConsulta)
            End With

            'Opciones del menú
            With Menu.Items
                .Add(New Separator)
                .Add(MenuOpcionAccesoFacil)
                .Add(MenuOpcionAplicacion)
                .Add(New Separator)
                .Add(MenuOpcionAcerca)
                .Add(New Separator)
            End With

            'Menu: Asignado
            ucTitulo.Menu = Menu

        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.CargarMenu", False, Nothing, False)
        End Try
    End Sub

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Each non-detail control gets a 26-pixel row. The height starts at 83 and grows 26 per row,
    ''' and the width is the larger of 263 and the widest control. For three controls of widths 200,
    ''' 300 and 250, that gives height 83 + 78 = 161 and width 300.
    ''' </summary>
    Private Sub Dibujar()
        Try

            'Valores sangria
            _Sangria = 0

            'Borrar todos los controles del lienzo
            grdContenido.Children.Clear()
            grdContenido.RowDefinitions.Clear()

            'Valores tamaño iniiales del formulario.
            Dim row As Integer = 0
            Dim roHeight As Integer = 83
            Dim roWidth As Integer = 263

            'Colocar los objetos
            For Each Ctrl As rtAppControl In Aplicacion.Controles

                If Not Ctrl.Detailed Then

                    'Definir la fila asignada para el control
                    Dim rowDefinition As New RowDefinition With {.Height = New GridLength(26)}

                    'Creo el control.
                    Dim ctl As New ucControl

                    'Agrego el renglón.
                    grdContenido.RowDefinitions.Add(rowDefinition)

                    'Añado el control. En automático el layout se encargará de actualizar su posición con la funcion de cambio de tamaño del grid.
                    grdContenido.Children.Add(ctl)

                    'Asigno el renglón a la propiedad del framework, que especifica donde lo coloca.
                    Grid.SetRow(ctl, row)

                    'Incrusto el objeto.
                    ctl.Control = Ctrl

                    'Incremento la variable de dibujo
                    row = row + 1
                    roHeight = roHeight + 26

                    'Evaluar si el ancho es mayor.
                    If Ctrl.Width > roWidth Then
                        roWidth = Ctrl.Width
                    End If
                End If
            Next

            ' The detail grid's row height comes from AppGridHeight, with a floor of 100. Val
            ' returns 0 for non-numeric text, so "250" gives 250 while "80" or an empty value
            ' gives 100. That height is added to the window height.
            If Aplicacion.EsDetallado Then

                'Alto de la tabla de detalle
                Dim rowGridHeigth As Integer = 0

                If Val(Aplicacion.ObtenerParametroValor("AppGridHeight")) > 100 Then
                    rowGridHeigth = Val(Aplicacion.ObtenerParametroValor("AppGridHeight"))
                Else
                    rowGridHeigth = 100
                End If

                roHeight = roHeight + rowGridHeigth

                'Grid Detallado
                Dim rowGrid As RowDefinition = New RowDefinition With {.Height = New GridLength(rowGridHeigth)}

                'Define  el grid.
                grdContenido.RowDefinitions.Add(rowGrid)

                'Añado el grid. En automático el layout se encargará de actualizar su posición con la funcion de cambio de tamaño del grid.
                grdContenido.Children.Add(GridDetalle)

                'Asigno el renglón a la propiedad del framework, que especifica donde lo coloca.
                Grid.SetRow(GridDetalle, row)

                'Mostrar grid
                GridDetalle.Visibility = Visibility.Visible

                'Inicio las columnas
                GridDetalle.Columns.Clear()

                'Definir columnas.
                For Each Ctrl As rtAppControl In Aplicacion.Controles

                    If Ctrl.Detailed Then
                        ' Column paths use "Ctl:" plus the caption, the same column names
                        ' Incrustar looks for in TablaParametros. Type 1 is a text column,
                        ' read-only when ControlStyleID is 3. Type 2 is a combo bound to the
                        ' caption plus "ID". Type 3 is plain text and type 4 is a checkbox. Any
                        ' other type gets no column.
                        Select Case Ctrl.TypeControlID

                            Case 1
                                Dim blnSolo As Boolean = (Ctrl.ControlStyleID = 3)

                                GridDetalle.Columns.Add(New DataGridTextColumn() With {.Binding = New Binding() With {.Path = New PropertyPath("Ctl:" & Ctrl.ControlCaption, .Mode = BindingMode.TwoWay)}, .Width = Ctrl.Width, .Header = Ctrl.ControlCaption, .IsReadOnly = blnSolo, .HeaderStringFormat = Ctrl.Format})
                            Case 2
                                Dim dgcLista As New DataGridComboBoxColumn() With {.SelectedValueBinding = New Binding() With {.Path = New PropertyPath("Ctl:" & Ctrl.ControlCaption & "ID", .Mode = BindingMode.TwoWay)}, .Width = Ctrl.Width, .Header = Ctrl.ControlCaption}
                                ' The items are the control's data rows, shown and valued as
                                ' ucControl shows its own list.
                                Dim TablaDatos As rtAppData = Aplicacion.TablaDatosID(Ctrl.DataID)
                                ' When TablaDatosID finds no data for the control, the combo
                                ' column is added with no items.
                                If Not IsNothing(TablaDatos) Then
                                    dgcLista.ItemsSource = TablaDatos.ObtenerTabla(False).DefaultView
                                    dgcLista.DisplayMemberPath = TablaDatos.DisplayMember
                                    dgcLista.SelectedValuePath = TablaDatos.ValueMember
                                End If
                                GridDetalle.Columns.Add(dgcLista)
                            Case 3
                                GridDetalle.Columns.Add(New DataGridTextColumn() With {.Binding = New Binding() With {.Path = New PropertyPath("Ctl:" & Ctrl.ControlCaption, .Mode = BindingMode.TwoWay)}, .Width = Ctrl.Width, .Header = Ctrl.ControlCaption})
                            Case 4
                                GridDetalle.Columns.Add(New DataGridCheckBoxColumn() With {.Binding = New Binding() With {.Path = New PropertyPath("Ctl:" & Ctrl.ControlCaption, .Mode = BindingMode.TwoWay)}, .Width = Ctrl.Width, .Header = Ctrl.ControlCaption})
                        End Select
                    End If

                Next

            End If

            ' The width changes only above the 263 base. The height changes only above 88, which
            ' needs at least one row or the detail grid. For the 161 example, the window gets
            ' Height 166.
            If roWidth > 263 Then
                Me.Width = roWidth
            End If

            If roHeight > 88 Then
                Me.Height = roHeight + 5
            End If

            ' The Height assigned just above, not ActualHeight, which still holds the last layout
            ' pass and would cut off the new rows.
            Me.MaxHeight = Me.Height

            ' AppFormWidth applies only when it is wider than the computed width. For example, 500
            ' against a computed 300 gives 500, while 200 leaves 300.
            If Val(Aplicacion.ObtenerParametroValor("AppFormWidth")) > roWidth Then
                Me.Width = Val(Aplicacion.ObtenerParametroValor("AppFormWidth"))
            End If

            'Centrar
            CentrarVentana()

        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.Dibujar", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Centres on the primary screen using the Width and Height just assigned by Dibujar. On a
    ''' 1920x1080 screen, a 300x166 window gets Left 810 and Top 457.
    ''' </summary>
    Private Sub CentrarVentana()
        Try
            Dim width As Double = SystemParameters.PrimaryScreenWidth
            Dim height As Double = SystemParameters.PrimaryScreenHeight

            Dim w As Double = Me.Width
            Dim h As Double = Me.Height

            Me.Left = width / 2 - w / 2
            Me.Top = height / 2 - h / 2
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.CentrarVentana", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after Dibujar, because it walks the row controls Dibujar created. After CargarDatos,
    ''' the visible value of each non-detail control that has a matching "Ctl:" column is written
    ''' into that column of every table row. An empty table therefore receives nothing.
    ''' </summary>
    Private Sub Incrustar()
        Try
            'Cargar datos.
            Aplicacion.CargarDatos()

            'Incrusto el grid
            GridDetalle.ItemsSource = Aplicacion.TablaParametros.DefaultView

            'Incrusto los controles.
            For Each uc As UIElement In grdContenido.Children
                If TypeOf uc Is ucControl Then
                    Dim ctl As ucControl = uc
                    ctl.Incrustar()
                    'Evaluar si el control existe
                    If Aplicacion.TablaParametros.Columns.Contains("Ctl:" & ctl.Control.ControlCaption) AndAlso Not ctl.Control.Detailed Then

                        For Each Fila As DataRow In Aplicacion.TablaParametros.Rows
                            Fila.Item(("Ctl:" & ctl.Control.ControlCaption)) = ctl.ValorVisible
                        Next

                    End If
                End If
            Next

            ' The delete setting is changed only when the parameter reads as true, so a false or
            ' missing value leaves the grid's existing setting.
            If LANMELIN.Base.NucleoLANMELIN.Cadenas.LogicoValido(Aplicacion.ObtenerParametroValor("AppAllowDeleteRows")) Then
                GridDetalle.CanUserDeleteRows = LANMELIN.Base.NucleoLANMELIN.Cadenas.LogicoValido(Aplicacion.ObtenerParametroValor("AppAllowDeleteRows"))
            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "vnaCaptura.Incrustar", False, Nothing, False)
        End Try
    End Sub

#End Region

#Region "Base de datos"

    ''' <summary>
    ''' Runs under the progress overlay. EjecutarFunciones(False) performs the save actions. When
    ''' one fails the window still closes, but as cancelled.
    ''' </summary>
    Public Sub Guardar(ByVal vnaVentana As CargaVentana)

        Try
            'Definir estado.
            vnaVentana.Estado = "Espere..."

            'Ejecutar elementos de guardar.
            Aplicacion.EjecutarFunciones(False)
            ' A save function that fails keeps its error in its status instead of throwing.
            If Aplicacion.ErrorEjecucion() Then
                ' Turning the reported error into an exception sends it through the same catch
                ' block as a thrown error.
                Throw New Exception("Error al ejecutar")
            End If

        Catch ex As Exception
            ' btnGuardar_Click set this to False before starting the save, so a failure has to set
            ' it back.
            clsMain.Cancelado = True
            ProcesarExcepcion(ex, "vnaCaptura.btnGuardar_Click", True, Nothing, False)
        End Try

    End Sub

#End Region


End Class
