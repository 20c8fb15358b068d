Imports TIPO_EXAM = ComunesCalif.Comunes.TIPO_EXAM

''' <summary>
''' The grading rules of ComunesCalif.Comunes.
''' </summary>
Public Class ComunesTests

    Private ReadOnly comunes As New ComunesCalif.Comunes()

    <Fact>
    Public Sub Derecho2_ClasificaPorLiteralesPuntosYPlan()
        Assert.Equal(TIPO_EXAM.ORD, comunes.Valida_Tipo_Examen_Derecho2(0, 12, 2010))
        Assert.Equal(TIPO_EXAM.EXT, comunes.Valida_Tipo_Examen_Derecho2(0, 11.9, 2010))
        Assert.Equal(TIPO_EXAM.EXT, comunes.Valida_Tipo_Examen_Derecho2(1, 20, 2010))
        Assert.Equal(TIPO_EXAM.TIT, comunes.Valida_Tipo_Examen_Derecho2(2, 0, 2006))
        Assert.Equal(TIPO_EXAM.REG, comunes.Valida_Tipo_Examen_Derecho2(2, 0, 2005))
        Assert.Equal(TIPO_EXAM.DER, comunes.Valida_Tipo_Examen_Derecho2(3, 0, 2010))
    End Sub

    <Fact>
    Public Sub Medicina_ClasificaPorLiteralesYPuntos()
        Assert.Equal(TIPO_EXAM.ORD, comunes.Valida_Tipo_Examen_Medicina(0, 12))
        Assert.Equal(TIPO_EXAM.EXT, comunes.Valida_Tipo_Examen_Medicina(0, 11))
        Assert.Equal(TIPO_EXAM.TIT, comunes.Valida_Tipo_Examen_Medicina(1, 20))
        Assert.Equal(TIPO_EXAM.REG, comunes.Valida_Tipo_Examen_Medicina(2, 20))
    End Sub

    <Fact>
    Public Sub PromedioParcial_ClasificaPorElPromedio()
        Assert.Equal(TIPO_EXAM.ORD, comunes.Valida_Tipo_Examen_Promedio_Parcial(3, 18))
        Assert.Equal(TIPO_EXAM.EXT, comunes.Valida_Tipo_Examen_Promedio_Parcial(3, 15))
        Assert.Equal(TIPO_EXAM.TIT, comunes.Valida_Tipo_Examen_Promedio_Parcial(3, 12))
        Assert.Equal(TIPO_EXAM.REG, comunes.Valida_Tipo_Examen_Promedio_Parcial(3, 11.9))
    End Sub

    <Fact>
    Public Sub ExtraOrdinario2_CadaRama()
        ' Numeric: only above 4.9 and below 6.
        Assert.True(comunes.Valida_Calificacion_ExtraOrdinario2("4.95", 3, 3, 0, 0, "011", 2010, "DER"))
        Assert.True(comunes.Valida_Calificacion_ExtraOrdinario2(" 5.9 ", 3, 3, 0, 0, "011", 2010, "DER"))
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("4.9", 3, 3, 0, 0, "011", 2010, "DER"))
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("6", 3, 3, 0, 0, "011", 2010, "DER"))
        ' NP: in 020, 009 and 019 only.
        Assert.True(comunes.Valida_Calificacion_ExtraOrdinario2("np", 3, 3, 0, 0, "020", 2010, "DER"))
        Assert.True(comunes.Valida_Calificacion_ExtraOrdinario2("NP", 3, 3, 0, 0, "019", 2010, "DER"))
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("NP", 3, 3, 0, 0, "011", 2010, "DER"))
        ' SD: in 020 once all partials are in and the law rules say EXT; in 009 by medicine's rules.
        Assert.True(comunes.Valida_Calificacion_ExtraOrdinario2("SD", 3, 3, 1, 14, "020", 2010, "DER"))
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("SD", 2, 3, 1, 14, "020", 2010, "DER"))
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("SD", 3, 3, 0, 24, "020", 2010, "DER"))
        Assert.True(comunes.Valida_Calificacion_ExtraOrdinario2("SD", 0, 3, 0, 0, "009", 2010, "DER"))
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("SD", 3, 3, 1, 14, "011", 2010, "DER"))
        ' Blank.
        Assert.False(comunes.Valida_Calificacion_ExtraOrdinario2("  ", 3, 3, 0, 0, "020", 2010, "DER"))
    End Sub

    <Fact>
    Public Sub EsOrdinarioYEsParcial()
        Assert.True(comunes.Es_Ordinario(ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True))
        Assert.False(comunes.Es_Ordinario(ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, False))
        Assert.False(comunes.Es_Ordinario(ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO, True))
        Assert.True(comunes.Es_Parcial(False))
        Assert.False(comunes.Es_Parcial(True))
    End Sub

End Class
