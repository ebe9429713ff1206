''' <summary>
''' An object of a runtime application that is loaded from one row of its rt* table and
''' identified by that row's ID.
''' </summary>
Public Interface iAppObject
    Property ID As Long
    Sub CargarObjetoRegistro(drRegistro As DataRow)
End Interface
