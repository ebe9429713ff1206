''' <summary>
''' Command types of rtAppFunction; the numbers are those of rtAppFunction.CommandType and its
''' TablaTipos.
''' </summary>
Public Enum EnumTipoComando
    ProcedimientoAlmacenado = 1
    SentenciaSql = 2
    MetodoLANMELIN = 3
    FuncionLANMELIN = 4
End Enum

''' <summary>
''' Control types of rtAppControl, as rtAppControl.TablaTipos lists them.
''' </summary>
Public Enum EnumTipoDeControl
    Texto = 1
    TiposEspecificos = 2
    Fecha = 3
    Logico = 4
End Enum

''' <summary>
''' Run states of a function; the numbers are those of rtAppFunction.EstadoEjecucion.
''' </summary>
Public Enum EnumEstadoEvento
    EnEspera = 0
    EnEjecucion = 1
    Correcto = 2
    ConError = 3
End Enum

''' <summary>
''' Events that run a function; the numbers are those of rtAppFunction.TablaEventos.
''' </summary>
Public Enum EnumEventoFuncion
    FuncionDeGuardado = 1
    FuncionDeCancelacion = 2
    FuncionDeInicio = 3
    FuncionDeFinalizacion = 4
    FuncionDeValidacion = 5
End Enum

''' <summary>
''' Parameter types; the number is that of rtAppParameter.ParameterType.Parametro.
''' </summary>
Public Enum EnumTipoParametro
    ParametroDeEnteros = 2
End Enum

''' <summary>
''' Source types of rtAppData, as rtAppData.TablaTipos lists them. A view is read with an SQL
''' instruction.
''' </summary>
Public Enum EnumTipoDatoFuente
    VisualizacionDeDatos = 2
End Enum

''' <summary>
''' Units of a document item against its product.
''' </summary>
Public Enum Unidades
    Ninguna = 0
End Enum
