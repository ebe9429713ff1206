' Stand-in of the host object that the ERP program hands to AccesoFacil (clsMain.XEngineLib).
' It holds only the members that the add-in reads. The licence check always refuses, and the
' connection string comes from the FullConnectionString setting of App.config.
Public Class XEngineLib

    Public Property OwnedBusinessEntityID As Long
    Public Property UserID As Long
    Public Property GroupID As Long
    Public Property DataLayer As New CapaDatos

    Public Function LicenceIsAtLeast(sNivel As String) As Boolean
        Return False
    End Function

    Public Class CapaDatos
        Public ReadOnly Property FullConnectionString As String
            Get
                Return System.Configuration.ConfigurationManager.AppSettings("FullConnectionString")
            End Get
        End Property
    End Class

End Class
