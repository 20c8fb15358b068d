''' <summary>
''' The grading rules of ComunesCalif.Comunes.
''' </summary>
Public Class ComunesTests

    ''' <summary>
    ''' The rule methods tested here read no field, so one instance without setCiclo serves every
    ''' assertion.
    ''' </summary>
    Private ReadOnly reglas As New ComunesCalif.Comunes()

    <Fact>
    Public Sub Derecho2_ClasificaPorLiteralesPuntosYPlan()
        ' Exactly 12 points with no literal meets PUNTOS_ORDINARIO; 11.9 falls short and drops to
        ' EXT through the contador_lit <= 1 branch.
        Assert.Equal(Comunes.TIPO_EXAM.ORD, reglas.Valida_Tipo_Examen_Derecho2(0, 12, 2010))
        Assert.Equal(Comunes.TIPO_EXAM.EXT, reglas.Valida_Tipo_Examen_Derecho2(0, 11.9, 2010))
        ' Points are weighed only when there is no literal, so one literal gives EXT even with 20
        ' points.
        Assert.Equal(Comunes.TIPO_EXAM.EXT, reglas.Valida_Tipo_Examen_Derecho2(1, 20, 2010))
        ' Plan 2006 equals PLAN_DERECHO_CON_TITULO, so the >= test gives TIT, while 2005 gives
        ' REG; three literals pass every branch and give DER.
        Assert.Equal(Comunes.TIPO_EXAM.TIT, reglas.Valida_Tipo_Examen_Derecho2(2, 0, 2006))
        Assert.Equal(Comunes.TIPO_EXAM.REG, reglas.Valida_Tipo_Examen_Derecho2(2, 0, 2005))
        Assert.Equal(Comunes.TIPO_EXAM.DER, reglas.Valida_Tipo_Examen_Derecho2(3, 0, 2010))
    End Sub

    <Fact>
    Public Sub Medicina_ClasificaPorLiteralesYPuntos()
        Assert.Equal(Comunes.TIPO_EXAM.ORD, reglas.Valida_Tipo_Examen_Medicina(0, 12))
        ' In medicine, no literal with 11 points gives EXT, and two or more literals give REG
        ' whatever the points.
        Assert.Equal(Comunes.TIPO_EXAM.EXT, reglas.Valida_Tipo_Examen_Medicina(0, 11))
        Assert.Equal(Comunes.TIPO_EXAM.TIT, reglas.Valida_Tipo_Examen_Medicina(1, 20))
        Assert.Equal(Comunes.TIPO_EXAM.REG, reglas.Valida_Tipo_Examen_Medicina(2, 20))
    End Sub

    <Fact>
    Public Sub PromedioParcial_ClasificaPorElPromedio()
        ' The averages are 18/3 = 6, 15/3 = 5, 12/3 = 4 and 11.9/3 ≈ 3.97, one case at or just
        ' below each threshold.
        Assert.Equal(Comunes.TIPO_EXAM.ORD, reglas.Valida_Tipo_Examen_Promedio_Parcial(3, 18))
        Assert.Equal(Comunes.TIPO_EXAM.EXT, reglas.Valida_Tipo_Examen_Promedio_Parcial(3, 15))
        Assert.Equal(Comunes.TIPO_EXAM.TIT, reglas.Valida_Tipo_Examen_Promedio_Parcial(3, 12))
        Assert.Equal(Comunes.TIPO_EXAM.REG, reglas.Valida_Tipo_Examen_Promedio_Parcial(3, 11.9))
    End Sub

    <Fact>
    Public Sub ExtraOrdinario2_CadaRama()
        ' Numeric: only above 4.9 and below 6.
        Assert.True(reglas.Valida_Calificacion_ExtraOrdinario2("4.95", 3, 3, 0, 0, "011", 2010, "DER"))
        ' The padded value is trimmed before parsing. Both bounds are strict, so 4.9 and 6 lie
        ' outside the window.
        Assert.True(reglas.Valida_Calificacion_ExtraOrdinario2(" 5.9 ", 3, 3, 0, 0, "011", 2010, "DER"))
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("4.9", 3, 3, 0, 0, "011", 2010, "DER"))
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("6", 3, 3, 0, 0, "011", 2010, "DER"))
        ' NP: in 020, 009 and 019 only.
        Assert.True(reglas.Valida_Calificacion_ExtraOrdinario2("np", 3, 3, 0, 0, "020", 2010, "DER"))
        Assert.True(reglas.Valida_Calificacion_ExtraOrdinario2("NP", 3, 3, 0, 0, "019", 2010, "DER"))
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("NP", 3, 3, 0, 0, "011", 2010, "DER"))
        ' SD: in 020 once all partials are in and the law rules say EXT; in 009 by medicine's rules.
        Assert.True(reglas.Valida_Calificacion_ExtraOrdinario2("SD", 3, 3, 1, 14, "020", 2010, "DER"))
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("SD", 2, 3, 1, 14, "020", 2010, "DER"))
        ' No literal and 24 points give ORD rather than EXT, so the result is False.
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("SD", 3, 3, 0, 24, "020", 2010, "DER"))
        ' Faculty 009 ignores contador_calif: no partials in, no literal and 0 points give EXT
        ' under the medicine rules.
        Assert.True(reglas.Valida_Calificacion_ExtraOrdinario2("SD", 0, 3, 0, 0, "009", 2010, "DER"))
        ' SD in any faculty other than 020 or 009 falls through to the final False.
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("SD", 3, 3, 1, 14, "011", 2010, "DER"))
        ' Blank.
        Assert.False(reglas.Valida_Calificacion_ExtraOrdinario2("  ", 3, 3, 0, 0, "020", 2010, "DER"))
    End Sub

    <Fact>
    Public Sub EsOrdinarioYEsParcial()
        Assert.True(reglas.Es_Ordinario(Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True))
        Assert.False(reglas.Es_Ordinario(Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, False))
        ' Es_Ordinario needs both the ordinario flag and the ORDINARIO type.
        Assert.False(reglas.Es_Ordinario(Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO, True))
        Assert.True(reglas.Es_Parcial(False))
        Assert.False(reglas.Es_Parcial(True))
    End Sub

End Class
