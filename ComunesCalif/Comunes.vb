''' <summary>
''' Common grading rules of the faculties: which exam a student without the right to the ordinary
''' exam (SD) is sent to, and whether an ordinary grade sends the student to the extraordinary one.
''' contador_lit counts a student's literal partial grades (NP, SD), calificaciones sums the numeric
''' ones, contador_calif counts the partials seen and num_examenes the partials of the subject.
''' </summary>
Public Class Comunes

    Private clave_ciclo_escolar As String

    ''' <summary>
    ''' Final exam codes, as clave_tipo_examen of the kardex rows, and the partial codes of
    ''' regularisation groups. The PARCIAL_* values are TEXAMENPARCIAL codes, kept above the partial
    ''' numbers (1, 2, 3, ...) that a regularisation group passes as its exam type.
    ''' </summary>
    Public Enum TIPOSEXAMEN_MEDICINA
        ORDINARIO = 1
        EXTRAORDINARIO = 2
        TITULO = 3
        REGULARIZACION = 4
        PASANTIA = 5
        PARCIAL_PROMEDIO = TEXAMENPARCIAL.PROMEDIO
        PARCIAL_ORDINARIO = TEXAMENPARCIAL.ORDINARIO
        PARCIAL_EXTRAORDINARIO = TEXAMENPARCIAL.EXTRAORDINARIO
    End Enum

    ''' <summary>
    ''' clave_tipo_examen of the partial grade rows.
    ''' </summary>
    Public Enum TEXAMENPARCIAL
        PARCIAL = 10
        PROMEDIO = 11
        ORDINARIO = 12
        EXTRAORDINARIO = 13
    End Enum

    ''' <summary>
    ''' The exam a student is sent to. REG is the regularisation exam; DER means the student lost
    ''' the right to every exam and takes the subject again.
    ''' </summary>
    Public Enum TIPO_EXAM
        ORD = 1
        EXT = 2
        TIT = 3
        REG = 4
        DER = 5
    End Enum

    ''' <summary>
    ''' Administrative registers of an SD: ET extraordinary, EE title, RM retake the subject.
    ''' </summary>
    Public Enum TIPO_SD
        ET = 1
        EE = 2
        RM = 3
    End Enum

    ' The average of the partials that keeps the right to each exam.
    Private Const PROMEDIO_ORDINARIO As Double = 6
    Private Const PROMEDIO_EXTRAORDINARIO As Double = 5
    Private Const PROMEDIO_TITULO As Double = 4
    ' Sum of the numeric partials that keeps the right to the ordinary exam: two partials of 6.
    Private Const PUNTOS_ORDINARIO As Double = 12
    ' Law plans from this key on have the title exam; earlier ones send to regularisation.
    Private Const PLAN_DERECHO_CON_TITULO As Short = 2006

    Public Sub setCiclo(ByVal ciclo As String)
        clave_ciclo_escolar = ciclo
    End Sub

    ''' <summary>
    ''' Law faculty: no missed partial and enough points keep the ordinary exam; one missed partial
    ''' or too few points send to the extraordinary; two to the title exam (regularisation in plans
    ''' before PLAN_DERECHO_CON_TITULO); more lose the right to every exam.
    ''' </summary>
    Public Function Valida_Tipo_Examen_Derecho2(ByVal contador_lit As Short, ByVal calificaciones As Double, ByVal clavePlanEstudios As Short) As TIPO_EXAM
        If contador_lit = 0 AndAlso calificaciones >= PUNTOS_ORDINARIO Then
            Return TIPO_EXAM.ORD
        ElseIf contador_lit <= 1 Then
            Return TIPO_EXAM.EXT
        ElseIf contador_lit = 2 Then
            If clavePlanEstudios >= PLAN_DERECHO_CON_TITULO Then
                Return TIPO_EXAM.TIT
            End If
            Return TIPO_EXAM.REG
        End If
        Return TIPO_EXAM.DER
    End Function

    ''' <summary>
    ''' Medicine: no missed partial and enough points keep the ordinary exam, otherwise no missed
    ''' partial sends to the extraordinary; one missed partial to the title exam; more to
    ''' regularisation.
    ''' </summary>
    Public Function Valida_Tipo_Examen_Medicina(ByVal contador_lit As Short, ByVal calificaciones As Double) As TIPO_EXAM
        If contador_lit = 0 Then
            If calificaciones >= PUNTOS_ORDINARIO Then
                Return TIPO_EXAM.ORD
            End If
            Return TIPO_EXAM.EXT
        ElseIf contador_lit = 1 Then
            Return TIPO_EXAM.TIT
        End If
        Return TIPO_EXAM.REG
    End Function

    ''' <summary>
    ''' By the average of the num_examenes partials: 6 or more ordinary, 5 or more extraordinary,
    ''' 4 or more title, below that regularisation.
    ''' </summary>
    Public Function Valida_Tipo_Examen_Promedio_Parcial(ByVal num_examenes As Short, ByVal calificaciones As Double) As TIPO_EXAM
        Dim promedio As Double = calificaciones / num_examenes
        If promedio >= PROMEDIO_ORDINARIO Then
            Return TIPO_EXAM.ORD
        ElseIf promedio >= PROMEDIO_EXTRAORDINARIO Then
            Return TIPO_EXAM.EXT
        ElseIf promedio >= PROMEDIO_TITULO Then
            Return TIPO_EXAM.TIT
        End If
        Return TIPO_EXAM.REG
    End Function

    ''' <summary>
    ''' Whether an ordinary grade sends the student to the extraordinary exam. A numeric grade does
    ''' above 4.9 and below 6. NP does in 020 and 009, and otherwise only in 019. SD does, once all
    ''' partials are in, when the law rules (020) or, in 009, the medicine rules send to the
    ''' extraordinary. A blank or other grade does not.
    ''' </summary>
    Public Function Valida_Calificacion_ExtraOrdinario2(ByVal calificacion As String, ByVal contador_calif As Short, ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal calificaciones As Double, ByVal facultad As String, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        Dim valor As Double
        calificacion = calificacion.Trim.ToUpper
        If calificacion = "NP" Then
            Return facultad = "020" OrElse facultad = "009" OrElse facultad = "019"
        ElseIf calificacion = "SD" Then
            If facultad = "020" Then
                Return contador_calif = num_examenes AndAlso Valida_Tipo_Examen_Derecho2(contador_lit, calificaciones, clavePlanEstudios) = TIPO_EXAM.EXT
            ElseIf facultad = "009" Then
                Return Valida_Tipo_Examen_Medicina(contador_lit, calificaciones) = TIPO_EXAM.EXT
            End If
        ElseIf Double.TryParse(calificacion, valor) Then
            ' The extraordinary window: failed the ordinary (below 6) but above 4.9.
            Return valor > 4.9 AndAlso valor < 6
        End If
        Return False
    End Function

    ''' <summary>
    ''' The ordinary exam of an ordinario group.
    ''' </summary>
    Public Function Es_Ordinario(ByVal tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean) As Boolean
        Return ordinario AndAlso tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO
    End Function

    ''' <summary>
    ''' A regularisation group, whose exams are partials.
    ''' </summary>
    Public Function Es_Parcial(ByVal ordinario As Boolean) As Boolean
        Return Not ordinario
    End Function

End Class
