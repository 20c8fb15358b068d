''' <summary>
''' The grade loads of FormCalif, through its constructor and Cargar_dll, on the stand-in's data.
''' </summary>
Public Class GruposTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this runs before every test.
    ''' </summary>
    Public Sub New()
        ServidorPrueba.Iniciar()
    End Sub

    Private Function Forma(ByVal grupo As String, ByVal materia As String, ByVal tipo As Short, ByVal ordinario As Boolean, ByVal facultad As String,
                           Optional ByVal claveGrado As String = "", Optional ByVal impresion As Boolean = False) As GruposCalif.FormCalif
        ' The arguments follow the order of Programa's command line, with a fixed cycle, period,
        ' rpe, plan "2010", career "DER" and generation 2024.
        Return New GruposCalif.FormCalif("2026-2027", "01", grupo, materia, "123", tipo, ordinario, facultad, "2010", "DER", 2024, claveGrado, impresion)
    End Function

    Private Function Columna(ByVal dt As DataTable, ByVal nombre As String) As String()
        ' NULL is kept as Nothing, because CStr of DBNull throws, and this lets a test tell a
        ' missing value from an empty string.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) If(r.IsNull(nombre), Nothing, CStr(r(nombre)))).ToArray()
    End Function

    <Fact>
    Public Sub Ordinario_CargaCadaAlumnoConSuCalificacionYActa()
        Dim dt As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "011").Cargar_dll()
        Assert.Equal({"8", "5.5", "SD", "4", "NP"}, Columna(dt, "calificacion"))
        ' The numero column runs 1 to 5 in the same order as the grades.
        Assert.Equal({"1", "2", "3", "4", "5"}, Columna(dt, "numero"))
        Assert.Equal("501", Renglon(dt, 1001)("numero_acta"))
        Assert.Equal("2026-12-01", Renglon(dt, 1001)("fecha_acta"))
        ' A student without an acta gets "0" here, not NULL.
        Assert.Equal("0", Renglon(dt, 1002)("numero_acta"))
    End Sub

    <Fact>
    Public Sub Ordinario020_AlImprimirLicenciaturaOcultaAQuienNoClasificaOTieneSD()
        ' Faculty 020 with grade level "L" and printing keeps only 1001 of the five students of
        ' group A01.
        Dim impreso As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "020", "L", True).Cargar_dll()
        Assert.Equal({"1001"}, Columna(impreso, "clave_unica"))
        Assert.Equal("OR", Renglon(impreso, 1001)("nombre_corto"))

        ' Changing only the printing flag, or only the grade level to "M", brings back all five
        ' rows, so both conditions are needed for the filter.
        Dim mostrado As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "020", "L", False).Cargar_dll()
        Assert.Equal({"8", "5.5", "SD", "4", "NP"}, Columna(mostrado, "calificacion"))
        Assert.Equal(5, Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "020", "M", True).Cargar_dll().Rows.Count)

        ' An ordinary grade not captured yet (NULL) still shows the student, with no grade.
        Dim sinCalificacion As DataTable = Forma("A04", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "020").Cargar_dll()
        Assert.Equal({"1008"}, Columna(sinCalificacion, "clave_unica"))
        Assert.True(sinCalificacion.Rows(0).IsNull("calificacion"))
    End Sub

    <Fact>
    Public Sub Ordinario092Y010_LlenanPromedioRegistroYExamenOrdinarioDeLosParciales()
        Dim dt As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "092").Cargar_dll()
        ' 1001 gets an empty registro_administrativo while 1002 gets "ET"; a student with no
        ' partial average, such as 1003, keeps it NULL.
        Assert.Equal({"8", "", "9"}, {Renglon(dt, 1001)("promedio_parcial"), Renglon(dt, 1001)("registro_administrativo"), Renglon(dt, 1001)("examen_ordinario")})
        Assert.Equal({"5", "ET", "SD"}, {Renglon(dt, 1002)("promedio_parcial"), Renglon(dt, 1002)("registro_administrativo"), Renglon(dt, 1002)("examen_ordinario")})
        Assert.True(Renglon(dt, 1003).IsNull("promedio_parcial"))

        ' In 010 the ORDINARIO partial does not fill examen_ordinario.
        dt = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "010").Cargar_dll()
        Assert.True(Renglon(dt, 1001).IsNull("examen_ordinario"))
        Assert.Equal({"5", "ET", "SD", "5.5"}, {Renglon(dt, 1002)("promedio_parcial"), Renglon(dt, 1002)("registro_administrativo"), Renglon(dt, 1002)("examen_ordinario"), Renglon(dt, 1002)("calificacion")})
    End Sub

    <Fact>
    Public Sub Extraordinario_SoloQuienesTienenDerechoNumeradosEnOrden()
        ' The extraordinary list is renumbered from 1, so its numbers do not follow the ordinary
        ' list's order.
        Dim dt As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO, True, "011").Cargar_dll()
        Assert.Equal({"1002", "1004"}, Columna(dt, "clave_unica"))
        Assert.Equal({"1", "2"}, Columna(dt, "numero"))
        Assert.Equal({"7", "NP"}, Columna(dt, "calificacion"))
    End Sub

    <Fact>
    Public Sub Titulo_CambioDeSinodalMuestraSIYCSSiElProfesorNoEsElAutorizado()
        Dim dt As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.TITULO, True, "011").Cargar_dll()
        Assert.Equal({"1004", "1005"}, Columna(dt, "clave_unica"))
        Assert.Equal({"SI", "SI"}, Columna(dt, "cambio_sinodal"))
        ' Because of the sinodal change, student 1004 shows "CS" in place of a grade.
        Assert.Equal({"CS", "8"}, Columna(dt, "calificacion"))
        Assert.Equal("702", Renglon(dt, 1005)("numero_acta"))
    End Sub

    <Fact>
    Public Sub Regularizacion_CalificacionDelParcialPedido()
        ' With ordinario False, type 2 is partial number 2, not EXTRAORDINARIO, and the result has
        ' no fecha_acta column.
        Dim dt As DataTable = Forma("R01", "101", 2, False, "011").Cargar_dll()
        Assert.Equal({"6", "NP"}, Columna(dt, "calificacion"))
        Assert.False(dt.Columns.Contains("fecha_acta"))

        ' Other faculties have only numbered partials: the partial ordinary rows show nobody.
        Assert.Equal(0, Forma("R01", "101", Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO, False, "011").Cargar_dll().Rows.Count)
    End Sub

    <Fact>
    Public Sub Regularizacion_ParcialPromedioOrdinarioYExtraordinario()
        ' The PARCIAL_* types are the TEXAMENPARCIAL codes 11 and 12, tried here in faculties 009
        ' and 092.
        Assert.Equal({"7", "5.5"}, Columna(Forma("R01", "101", Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO, False, "009").Cargar_dll(), "calificacion"))
        Assert.Equal({"9", "5"}, Columna(Forma("R01", "101", Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO, False, "092").Cargar_dll(), "calificacion"))

        ' Only the student whose average is in the extraordinary window is shown, numbered 1.
        Dim dt As DataTable = Forma("R01", "101", Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_EXTRAORDINARIO, False, "010").Cargar_dll()
        Assert.Equal({"1007"}, Columna(dt, "clave_unica"))
        Assert.Equal({"1", "8"}, {dt.Rows(0)("numero").ToString(), dt.Rows(0)("calificacion")})
    End Sub

    <Fact>
    Public Sub UnAlumno_SoloEseYUnaClaveSinInscripcionDaTablaVacia()
        ' The overload that takes an Integer loads one student by clave_unica.
        Dim dt As DataTable = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "011").Cargar_dll(1003)
        Assert.Equal({"1003"}, Columna(dt, "clave_unica"))
        Assert.Equal({"SD"}, Columna(dt, "calificacion"))

        ' A clave with no enrolment gives an empty table, not Nothing, unlike the cases in the
        ' next test.
        dt = Forma("A01", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "011").Cargar_dll(9999)
        Assert.NotNull(dt)
        Assert.Equal(0, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub TipoDeExamenNoPermitidoOGrupoSinInscritos_DanNothing()
        ' In the same group A02, the title exam gives Nothing while the extraordinary exam gives a
        ' table; group A03 has no enrolled students and also gives Nothing.
        Assert.Null(Forma("A02", "102", Comunes.TIPOSEXAMEN_MEDICINA.TITULO, True, "011").Cargar_dll())
        Assert.NotNull(Forma("A02", "102", Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO, True, "011").Cargar_dll())
        Assert.Null(Forma("A03", "101", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, "011").Cargar_dll())
    End Sub

    <Fact>
    Public Sub SelectDataTable_CopiaSoloLosRenglonesDelFiltro()
        Dim dt As New DataTable
        dt.Columns.Add("clave", GetType(Integer))
        dt.Rows.Add(1)
        dt.Rows.Add(2)
        dt.Rows.Add(3)
        ' SelectDataTable is called on a FormCalif built without parameters. The row with clave 1
        ' fails the filter, and a filter that matches nothing still returns a table with zero
        ' rows.
        Dim resultado As DataTable = New GruposCalif.FormCalif().SelectDataTable(dt, "clave >= 2")
        Assert.Equal({2, 3}, resultado.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("clave"))).ToArray())
        Assert.Equal(0, New GruposCalif.FormCalif().SelectDataTable(dt, "clave > 5").Rows.Count)
    End Sub

End Class
