' The tests run one at a time: under Mono, two threads that create FormCalif's Windows Forms
' controls at once can crash the test host.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the SQL Server stand-in once, on the port where the conexion setting points, with db/ and
''' the test data.
''' </summary>
Public Module ServidorPrueba

    Private iniciado As Boolean

    Public Sub Iniciar()
        SyncLock GetType(ServidorPrueba)
            If iniciado Then Return
            Dim raiz As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until Directory.Exists(Path.Combine(raiz.FullName, "db"))
                raiz = raiz.Parent
            Loop
            SqlServerStandIn.Servidor.Iniciar(1433, Path.Combine(raiz.FullName, "db"),
                                              {Path.Combine(raiz.FullName, "tests", "GruposCalif.Tests", "datos_prueba.sql")})
            iniciado = True
        End SyncLock
    End Sub

    Public Function Renglon(ByVal dt As DataTable, ByVal clave_unica As Long) As DataRow
        Return dt.Select("clave_unica = " & clave_unica).Single()
    End Function

End Module
