''' <summary>
''' The internship listing, Cargar_dll(cve_unica As String), on the stand-in's data.
''' </summary>
Public Class PasantiaTests

    ''' <summary>
    ''' Every test instance calls Iniciar, but ServidorPrueba starts the server and loads the test
    ''' data only on the first call.
    ''' </summary>
    Public Sub New()
        ServidorPrueba.Iniciar()
    End Sub

    Private Function Materias(ByVal plan As String, ByVal carrera As String, ByVal clave_unica As String) As String()
        ' Only plan and carrera vary between tests, and every other constructor argument stays
        ' fixed, so the result depends on those two values and the clave unica.
        Dim forma As New GruposCalif.FormCalif("2026-2027", "01", "", "0", "123", 0, True, "011", plan, carrera, 2020, "", False)
        Dim dt As DataTable = forma.Cargar_dll(clave_unica)
        ' Passing Nothing through lets the tests assert Null when Cargar_dll gives no table.
        If dt Is Nothing Then Return Nothing
        ' Each row becomes "numero clave_materia materia", for example "1 204 Practica I", so the
        ' assertions also check the order and the numbering.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("numero") & " " & r("clave_materia") & " " & r("materia"))).ToArray()
    End Function

    <Fact>
    Public Sub Modalidad1ConCreditosOptativosPorCursar_CandidatasEntreLasNoAprobadas()
        Assert.Equal({"1 204 Practica I", "2 205 Practica II", "3 206 Seminario"}, Materias("2020", "ABC", "2001"))
    End Sub

    <Fact>
    Public Sub Modalidad1ConCreditosOptativosCompletos_SoloObligatorias()
        Assert.Equal({"1 204 Practica I", "2 205 Practica II", "3 207 Practica III"}, Materias("2020", "ABC", "2003"))
    End Sub

    <Fact>
    Public Sub OtraModalidad_CandidatasEntreLasNoAprobadas()
        Assert.Equal({"1 302 Clinica I", "2 303 Clinica II"}, Materias("2022", "XYZ", "2006"))
    End Sub

    <Fact>
    Public Sub Requisitos_UnoNoAprobadoDejaFueraLaMateriaYLasOtrasConservanSuNumero()
        ' Student 2002's list keeps Seminario at number 3 instead of renumbering it to 2.
        Assert.Equal({"1 204 Practica I", "3 206 Seminario"}, Materias("2020", "ABC", "2002"))
        ' 303 of plan 2023 has two requisites, both passed.
        Assert.Equal({"1 303 Clinica II"}, Materias("2023", "XYZ", "2010"))
    End Sub

    <Fact>
    Public Sub PlanActual_LasRevalidacionesDecidenSiSeRevisanLosRequisitos()
        ' The expected results depend on each student's revalidations: 2007 and 2009 give Nothing,
        ' while 2008 gets two subjects.
        Assert.Null(Materias("2021", "ABC", "2007"))
        Assert.Equal({"1 302 Clinica I", "2 303 Clinica II"}, Materias("2021", "ABC", "2008"))
        Assert.Null(Materias("2021", "ABC", "2009"))
        ' The revalidation's subject key, 40000, is above the range of a Short.
        Assert.Null(Materias("2021", "ABC", "2011"))
    End Sub

    <Fact>
    Public Sub CuatroCandidatasOSinMateriasAprobadas_DanNothing()
        ' Both students are expected to give Nothing, whether the cause is four candidates or no
        ' passed subjects.
        Assert.Null(Materias("2020", "ABC", "2004"))
        Assert.Null(Materias("2020", "ABC", "2005"))
    End Sub

End Class
