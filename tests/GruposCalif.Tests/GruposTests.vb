Imports TIPO = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA

Public Class GruposTests

    Public Sub New()
        ServidorPrueba.Iniciar()
    End Sub

    Private Function Forma(ByVal grupo As String, ByVal materia As String, ByVal tipo As Short, ByVal ordinario As Boolean, ByVal facultad As String,
                           Optional ByVal claveGrado As String = "", Optional ByVal impresion As Boolean = False) As GruposCalif.FormCalif
        Return New GruposCalif.FormCalif("2026-2027", "01", grupo, materia, "123", tipo, ordinario, facultad, "2010", "DER", 2024, claveGrado, impresion)
    End Function

    <Fact>
    Public Sub Ordinario_CargaCadaAlumnoConSuCalificacionYActa()
        Dim dt As DataTable = Forma("A01", "101", TIPO.ORDINARIO, True, "011").Cargar_dll()
        Assert.Equal({"8", "5.5", "SD", "4", "NP"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("calificacion"))).ToArray())
        Assert.Equal("501", Renglon(dt, 1001)("numero_acta"))
        Assert.Equal("2026-12-01", Renglon(dt, 1001)("fecha_acta"))
        Assert.Equal("0", Renglon(dt, 1002)("numero_acta"))
    End Sub

End Class
