''' <summary>
''' Command types of rtAppFunction; the number is that of rtAppFunction.CommandType.SQL and of
''' its TablaTipos.
''' </summary>
Public Enum EnumTipoComando
    SentenciaSql = 2
End Enum

''' <summary>
''' Control types of rtAppControl, as rtAppControl.TablaTipos lists them.
''' </summary>
Public Enum EnumTipoDeControl
    Texto = 1
    TiposEspecificos = 2
End Enum

''' <summary>
''' Run states of a function; the number is that of rtAppFunction.EstadoEjecucion.ConError.
''' </summary>
Public Enum EnumEstadoEvento
    ConError = 3
End Enum

''' <summary>
''' Events that run a function; the numbers are those of rtAppFunction.TablaEventos.
''' </summary>
Public Enum EnumEventoFuncion
    FuncionDeGuardado = 1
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
