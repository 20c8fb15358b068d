''' <summary>
''' Builds the grade-capture table for one class group. Cargar_dll queries the group's enrolments,
''' partial grades and kardex through a stored procedure on sqlconexion, checks that the chosen exam
''' type fits the subject's exam count, and returns the DataTable it binds to dgv_datos, or Nothing
''' when any step fails. Each enrolment becomes a row through Inserta_Renglones_DataTablexCodigo2,
''' whose Busca_Calificaciones searches fill the grade, registration and acta columns and decide,
''' through the mostrar_alumno flags, whether the student is listed at all. The columns that
''' Crea_Columnas_DataTablexCodigo2 creates and the ones those searches write depend on the same
''' facultad, ordinario and exam-type fields, so they must change together. A separate pasantia
''' path, the Cargar_dll overload with a String key, queries another procedure and lists up to three
''' candidate subjects whose requisites the student has passed; every load reads the fields set by
''' the long constructor.
''' </summary>
Public Class FormCalif

#Region "Variables Globales"
    Private clave_ciclo_escolar As String
    Private periodo As String
    Private clave_materia As String
    Private clave_grupo As String
    ''' <summary>
    ''' Compared with rpe_profesor_autorizado to tell whether this professor holds the final group
    ''' after a change of examiner.
    ''' </summary>
    Private rpe_profesor As String
    Private clave_unica As String
    Private clave_carrera As String
    Private clave_plan As String
    ''' <summary>
    ''' Only compared with "L", together with impresion, in the ordinary kardex search for faculty
    ''' "020".
    ''' </summary>
    Private claveGrado As String
    ''' <summary>
    ''' Starts as "", so with the parameterless constructor no faculty-specific column or branch is
    ''' taken.
    ''' </summary>
    Private facultad As String = ""
    ''' <summary>
    ''' It is passed where TIPOSEXAMEN_MEDICINA is expected, and for regularization groups its
    ''' numeric value is also matched against a partial's numero_parcial.
    ''' </summary>
    Private obj_tipo_examen As Short 'Valor entero que enmascara el tipo de examen
    ''' <summary>
    ''' Filled by Regresa_Num_Examenes from the result table at position 10; it becomes -1 when that
    ''' table is empty, which also ends the load.
    ''' </summary>
    Private num_examenes As Short    'Valor numerico que indica el numero de examenes que tiene la materia
    ''' <summary>
    ''' Read from the first row of the NUM_EXAMENES table; the kardex and partial searches receive
    ''' this value as their num_examenes argument, not the num_examenes field.
    ''' </summary>
    Private parcialesxmateria As Short 'Parciales que tiene la materia
    Private sumar_indice_examenes As Short 'Valor numerico que amarra el numero de examen con el tipo de examen
    Private generacion As Short    'Generación por la que cursó el alumno la materia
    ''' <summary>
    ''' Taken from the first cell of the AREA table, or -1 when that table is empty.
    ''' </summary>
    Private area_materia As Integer  'Area academica a la que pertenece la materia
    Private ordinario As Boolean    'Indica si el grupo es un grupo ordinario o es un grupo de regularizacion
    ''' <summary>
    ''' When True and claveGrado is "L", the ordinary kardex search for faculty "020" clears both
    ''' show flags in its fallback branches, so the student is left out.
    ''' </summary>
    Private impresion As Boolean

    ''' <summary>
    ''' Created anew by each Cargar_Datos from My.Settings.conexion; the two query methods open it,
    ''' fill their DataSet and close it again, also after an error.
    ''' </summary>
    Private sqlconexion As SqlClient.SqlConnection 'Variable global de la conexion
    ''' <summary>
    ''' Holds the whole INSCRIP table, a filtered copy with one student's rows, or Nothing when a
    ''' requested key has no enrolment.
    ''' </summary>
    Private DT_Inscripciones As DataTable
    ''' <summary>
    ''' Re-created by both Cargar_dll grade overloads and by every call of
    ''' Busca_Calificaciones_KardexClaveUnica_Ord2; the other grade checks create it only when it is
    ''' still Nothing.
    ''' </summary>
    Private OBJ_COMUNES_CALIF As ComunesCalif.Comunes
    ''' <summary>
    ''' Never reassigned in this class, so the parameterless Cargar_dll always loads the whole
    ''' group.
    ''' </summary>
    Private claveUnica As Integer = 0
#End Region

    ''' <summary>
    ''' Nothing is loaded here; the grid is filled only when a Cargar_dll overload is called.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Default professor key; the long constructor overwrites it right after calling this
        ' constructor.
        rpe_profesor = "0"
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Gives the form the group, exam and student data that the loads read.
    ''' </summary>
    Public Sub New(ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_grupo As String, ByVal clave_materia As String, _
                   ByVal rpe_profesor As String, ByVal obj_tipo_examen As Short, ByVal ordinario As Boolean, ByVal facultad As String, _
                   ByVal clave_plan As String, ByVal clave_carrera As String, ByVal generacion As Short, ByVal claveGrado As String, ByVal impresion As Boolean)
        ' Runs InitializeComponent first, so dgv_datos exists before any Cargar_dll call, and then
        ' every argument is stored in the field of the same name.
        Me.New()
        Me.clave_ciclo_escolar = clave_ciclo_escolar
        Me.periodo = periodo
        Me.clave_grupo = clave_grupo
        Me.clave_materia = clave_materia
        Me.rpe_profesor = rpe_profesor
        Me.obj_tipo_examen = obj_tipo_examen
        Me.ordinario = ordinario
        Me.facultad = facultad
        Me.clave_plan = clave_plan
        Me.clave_carrera = clave_carrera
        Me.generacion = generacion
        Me.claveGrado = claveGrado
        Me.impresion = impresion
    End Sub

    ''' <summary>
    ''' Loads the whole group: it passes the claveUnica field, which is 0. The return value is the
    ''' DataTable that Preparar_Datos bound to dgv_datos, read back from the grid's DataSource.
    ''' </summary>
    Public Function Cargar_dll() As DataTable

        ' Replaced by the DataSet that Cargar_Datos receives ByRef, or by Nothing when the query
        ' fails.
        Dim ds_datos As New DataSet

        ' A fresh Comunes object, set to the cycle, is ready before any grade check of this load
        ' asks it to classify a grade.
        OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
        OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)

        ' The steps run in this order because Cargar_Datos fills area_materia, DT_Inscripciones
        ' and num_examenes by reference for the two checks that follow. Any False gives Nothing.
        If Cargar_Datos(ds_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, DT_Inscripciones, num_examenes, claveUnica) Then
            If TipoExamen_vs_NumExamenes(obj_tipo_examen, num_examenes) Then
                If Cargar_DatagridView(dgv_datos, area_materia, ds_datos, ordinario, facultad, DT_Inscripciones, clave_plan, clave_carrera) Then
                    ' DataSource holds the table that Preparar_Datos bound, now filled with the
                    ' qualifying student rows.
                    Return dgv_datos.DataSource
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads only the student with this clave_unica, and 0 loads the whole group. A key with no
    ''' enrolment leaves DT_Inscripciones as Nothing while loading still reports success.
    ''' </summary>
    Public Function Cargar_dll(ByVal claveUnica As Integer) As DataTable

        Dim ds_datos As New DataSet

        OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
        OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)

        ' The claveUnica argument shadows the field here, so a nonzero value restricts
        ' DT_Inscripciones to that student's rows.
        If Cargar_Datos(ds_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, DT_Inscripciones, num_examenes, claveUnica) Then
            If TipoExamen_vs_NumExamenes(obj_tipo_examen, num_examenes) Then
                If Cargar_DatagridView(dgv_datos, area_materia, ds_datos, ordinario, facultad, DT_Inscripciones, clave_plan, clave_carrera) Then
                    Return dgv_datos.DataSource
                End If
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Copies parcialesxmateria from the first row; an empty or missing table returns False and
    ''' leaves the previous value, which starts at 0.
    ''' </summary>
    Private Function Regresa_NumeroExamenesxParcial(ByVal DT As DataTable, ByRef parcialesxmateria As Short) As Boolean
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
            parcialesxmateria = DT.Rows(0)("parcialesxmateria")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs the capture query and extracts what the rest of the load needs: the area, the exam
    ''' count, the partial count and the enrolments to list. Returns False when the query gives
    ''' nothing, the group has no enrolments, or the area or exam-count table is empty.
    ''' </summary>
    Private Function Cargar_Datos(ByRef DS_Datos As DataSet, ByVal clave_ciclo_escolar As String, _
                                  ByVal periodo As String, ByVal clave_grupo As String, _
                                  ByVal clave_materia As String, ByRef area_materia As Integer, _
                                  ByRef DT_Inscripciones As DataTable, _
                                  ByRef num_examenes As Short, ByVal claveUnica As Integer) As Boolean

        ' A new connection is built from the settings string on every load; Consulta_Capturas_BD
        ' opens and closes it.
        sqlconexion = New SqlClient.SqlConnection(My.Settings.conexion)

        ' DS_Datos is replaced here, so the DataSet created by Cargar_dll is discarded and the
        ' caller sees this one through ByRef.
        DS_Datos = Consulta_Capturas_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia)
        ' A group with no enrolment rows stops here, and Cargar_dll returns Nothing instead of an
        ' empty table.
        If DS_Datos Is Nothing OrElse DS_Datos.Tables(TABLAS.INSCRIP).Rows.Count = 0 Then
            Return False
        End If

        ' Fills area_materia ByRef; an empty AREA table ends the load with False.
        If Regresa_Area(DS_Datos.Tables(TABLAS.AREA), area_materia) = False Then
            Return False
        End If

        ' The exam count comes from the result table at position 10, matched on clave_materia.
        If Regresa_Num_Examenes(DS_Datos.Tables(10), clave_materia, num_examenes) = False Then
            Return False
        End If
        ' The result is ignored, so a missing NUM_EXAMENES row does not stop the load;
        ' parcialesxmateria just keeps its last value.
        Regresa_NumeroExamenesxParcial(DS_Datos.Tables(TABLAS.NUM_EXAMENES), parcialesxmateria)

        If DS_Datos.Tables(TABLAS.INSCRIP) IsNot Nothing AndAlso DS_Datos.Tables(TABLAS.INSCRIP).Rows.Count > 0 Then
            Dim dt_filtrado As DataTable = Nothing
            ' A nonzero key restricts the list to one student; 0 keeps every enrolment.
            If claveUnica <> 0 Then
                ' The filter is built by concatenation, e.g. claveUnica 4321 gives "clave_unica =
                ' 4321"; SelectDataTable returns a new table with the same columns and only the
                ' matching rows.
                dt_filtrado = SelectDataTable(DS_Datos.Tables(TABLAS.INSCRIP), "clave_unica = " & claveUnica)

                If dt_filtrado IsNot Nothing AndAlso dt_filtrado.Rows.Count > 0 Then
                    DT_Inscripciones = dt_filtrado
                Else
                    ' This path still returns True, so Preparar_Datos binds an empty table and
                    ' Cargar_dll returns that table rather than Nothing.
                    DT_Inscripciones = Nothing
                End If
            Else
                ' The DataSet's own table is used here, not a copy, so the rows the grid is built
                ' from are the queried rows themselves.
                DT_Inscripciones = DS_Datos.Tables(TABLAS.INSCRIP)
            End If
        Else
            DT_Inscripciones = Nothing
        End If
        Return True

    End Function

    ''' <summary>
    ''' Reads the first cell of the first row as the area number; an empty or missing table sets -1
    ''' and returns False, which ends the load.
    ''' </summary>
    Private Function Regresa_Area(ByVal DT_Area As DataTable, ByRef area_materia As Integer) As Boolean
        If DT_Area IsNot Nothing AndAlso DT_Area.Rows.Count > 0 Then
            area_materia = DT_Area.Rows(0).Item(0) 'Asigna la el numero del area a la que le corresponde la materia
            Return True
        End If
        area_materia = -1
        Return False
    End Function

    ''' <summary>
    ''' Preparar_Datos fills the grid, and the grid passes back through the ByRef parameter; since
    ''' Preparar_Datos returns True on every path, this function returns True whenever it is
    ''' reached.
    ''' </summary>
    Private Function Cargar_DatagridView(ByRef datagridview_datos As DataGridView, ByRef area_materia As Integer, _
                                         ByVal DS_Datos As DataSet, ByVal ordinario As Boolean, _
                                         ByVal facultad As String, ByVal DT_Inscripciones As DataTable, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        ' The caller passes the dgv_datos field itself, so this assignment keeps the field and the
        ' parameter on the same grid object.
        dgv_datos = datagridview_datos
        If Preparar_Datos(datagridview_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, DS_Datos, obj_tipo_examen, ordinario, facultad, DT_Inscripciones, clavePlanEstudios, claveCarrera) Then
            datagridview_datos = dgv_datos
        Else
            Return False
        End If

        Return True

    End Function

#Region "Para datatable"

    ''' <summary>
    ''' Binds a new grade table to the grid and adds a row for each enrolled student. No enrolments
    ''' leave the table empty.
    ''' </summary>
    Private Function Preparar_Datos(ByRef datagridview_datos As DataGridView, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_grupo As String, _
                                    ByVal clave_materia As String, ByRef area_materia As Integer, ByVal DS_Datos As DataSet, _
                                    ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean, ByVal facultad As String, _
                                    ByVal DT_Inscripciones As DataTable, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        ' The column set depends on the facultad field, ordinario and the exam type; the rows
        ' added below may write only to columns created here.
        Dim dt_datagrid As DataTable = Crea_Columnas_DataTablexCodigo2(obj_tipo_examen, ordinario, clavePlanEstudios, claveCarrera)
        Dim existen_calificaciones As Boolean = False
        Dim cambio_sinodal As Boolean = False
        ' Shared by every student of the loop, so rows kept for extraordinary exams are numbered
        ' 1, 2, 3 in order, skipping the students left out.
        Dim contador_extras As Short = 0
        ' Holds only the group's subject key; the kardex and ordinary-partial searches loop over
        ' it to match clave_materia.
        Dim lclave_materia_kardex As New ArrayList
        lclave_materia_kardex.Add(clave_materia)

        ' Binding the new table must come before Prepara_Columnas_DataGridView2, because
        ' Configura_Columna looks each grid column up by the name generated from the table's
        ' columns.
        datagridview_datos.DataSource = Nothing
        datagridview_datos.DataSource = dt_datagrid
        datagridview_datos = Prepara_Columnas_DataGridView2(datagridview_datos, obj_tipo_examen, ordinario, clavePlanEstudios, claveCarrera)
        If DT_Inscripciones IsNot Nothing Then
            For i As Short = 0 To DT_Inscripciones.Rows.Count - 1
                ' Each call builds one row and adds it to dt_datagrid only when the student
                ' qualifies; the loop index gives the row's default number, i + 1.
                dt_datagrid = Inserta_Renglones_DataTablexCodigo2(DT_Inscripciones.Rows(i), dt_datagrid, i, DS_Datos, obj_tipo_examen, existen_calificaciones, facultad, cambio_sinodal, contador_extras, lclave_materia_kardex, clavePlanEstudios, claveCarrera)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the unbound schema of the grade grid. Four base columns are always present; the
    ''' faculty codes add registration and partial-average columns, and ordinary groups with one of
    ''' the five final exam types add the acta, date and examiner-change columns.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo2(ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataTable
        Dim dt As New DataTable("Datos")
        Dim column As DataColumn = Nothing

        'Número
        column = New DataColumn("numero")
        ' numero cannot be null, so every added row must have its first column set, which both row
        ' builders do.
        column.DataType = Type.GetType("System.Int16")
        column.AllowDBNull = False
        column.ReadOnly = False
        dt.Columns.Add(column)

        'clave única
        column = New DataColumn("clave_unica")
        ' Int64, so the enrolment's clave_unica must convert to a whole number when the row is
        ' filled.
        column.DataType = Type.GetType("System.Int64")
        column.AllowDBNull = False
        column.ReadOnly = False
        dt.Columns.Add(column)

        'nombre del alumno
        column = New DataColumn("nombre_alumno")
        column.DataType = Type.GetType("System.String")
        column.AllowDBNull = False
        column.ReadOnly = False
        dt.Columns.Add(column)

        'calificacion
        column = New DataColumn("calificacion")
        ' String rather than a number, because grades are copied as they stand, including literal
        ' values such as NP, SD and CS.
        column.DataType = Type.GetType("System.String")
        column.AllowDBNull = True
        column.ReadOnly = False
        dt.Columns.Add(column)

        ' Each code listed here gets a nombre_corto column; the grade searches write nombre_corto
        ' only under codes from this list.
        If facultad = "020" OrElse facultad = "009" OrElse facultad = "092" OrElse facultad = "010" OrElse facultad = "824" Then
            column = New DataColumn("nombre_corto")
            column.DataType = Type.GetType("System.String")
            column.AllowDBNull = True
            column.ReadOnly = False
            dt.Columns.Add(column)

            ' These three columns exist only for codes "092", "010" and "824", the same codes
            ' under which Busca_Calificaciones_ParcialesxClaveUnica2 writes promedio_parcial,
            ' registro_administrativo and examen_ordinario.
            If facultad = "092" OrElse facultad = "010" OrElse facultad = "824" Then
                column = New DataColumn("promedio_parcial")
                column.DataType = Type.GetType("System.String")
                column.AllowDBNull = True
                column.ReadOnly = False
                dt.Columns.Add(column)

                column = New DataColumn("registro_administrativo")
                column.DataType = Type.GetType("System.String")
                column.AllowDBNull = True
                column.ReadOnly = False
                dt.Columns.Add(column)

                column = New DataColumn("examen_ordinario")
                column.DataType = Type.GetType("System.String")
                column.AllowDBNull = True
                column.ReadOnly = False
                dt.Columns.Add(column)
            End If
        End If

        ' Uses the ordinario parameter but the facultad field. Inserta_Renglones_DataTablexCodigo2
        ' reads these columns under the very same condition, so both tests must stay in step.
        If ordinario = True AndAlso (obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse _
                                    obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO OrElse _
                                    obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO OrElse _
                                    obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.REGULARIZACION OrElse _
                                    obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PASANTIA) Then

            column = New DataColumn("fecha_acta")
            column.DataType = Type.GetType("System.String")
            column.AllowDBNull = True
            column.ReadOnly = False
            dt.Columns.Add(column)

            column = New DataColumn("numero_acta")
            column.DataType = Type.GetType("System.String")
            column.AllowDBNull = True
            column.ReadOnly = False
            dt.Columns.Add(column)

            column = New DataColumn("fecha_entrega_calificaciones")
            column.DataType = Type.GetType("System.String")
            column.AllowDBNull = True
            column.ReadOnly = False
            dt.Columns.Add(column)

            column = New DataColumn("fecha_modificacion")
            column.DataType = Type.GetType("System.String")
            column.AllowDBNull = True
            column.ReadOnly = False
            dt.Columns.Add(column)

            'Para mostrar los alumnos que cambiaron de sinodal
            column = New DataColumn("cambio_sinodal")
            column.DataType = Type.GetType("System.String")
            column.AllowDBNull = True
            column.ReadOnly = False
            dt.Columns.Add(column)


        End If

        Return dt
    End Function

    ''' <summary>
    ''' Sets headers, alignment and width for the bound columns; the header over calificacion is
    ''' chosen by group kind, exam type and faculty, and no header is set for a type not listed
    ''' here.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridView2(ByVal dgv_datos As DataGridView, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataGridView
        ' agregada True takes the short branch of Configura_Columna, which sizes to the displayed
        ' cells and ignores the alignment and width arguments.
        dgv_datos = Configura_Columna(dgv_datos, "numero", "Num.", True, True, True, DataGridViewContentAlignment.NotSet, DataGridViewContentAlignment.MiddleCenter, Color.White)
        ' ancho 1 sizes the column to its header text.
        dgv_datos = Configura_Columna(dgv_datos, "clave_unica", "Clave Única", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "nombre_alumno", "Nombre de Alumno", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, Color.White)
        'Calificaciones
        If ordinario = True Then   'para grupos ordinarios
            If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO Then
                ' ancho 3 gives a fixed width of 100 pixels.
                dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Ordinario", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
            ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO Then
                dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Extraordinario", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
            ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO Then
                dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Título", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
            ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.REGULARIZACION Then
                dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Regularización", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
            ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PASANTIA Then
                dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Pasantía", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
            End If

            ' These two date columns exist only when Crea_Columnas_DataTablexCodigo2 added the
            ' acta set, that is, for one of the five exam types above.
            dgv_datos = Configura_Columna(dgv_datos, "fecha_entrega_calificaciones", "fecha_entrega_calificaciones", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
            dgv_datos = Configura_Columna(dgv_datos, "fecha_modificacion", "fecha_modificacion", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
        Else 'para grupos de regularizacion
            ' Regularization headers for these faculty codes depend on the partial exam type; any
            ' other code shows a single Parcial header.
            If facultad = "009" OrElse facultad = "092" OrElse facultad = "010" OrElse facultad = "824" Then
                If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO Then
                    dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Promedio Parcial", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
                ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
                    dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Parcial Ordinario", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
                ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_EXTRAORDINARIO Then
                    dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Parcial ExtraOrdinario", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
                End If
            Else
                dgv_datos = Configura_Columna(dgv_datos, "calificacion", "Parcial", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
            End If
        End If

        'Reg admin
        If facultad = "020" OrElse facultad = "009" OrElse facultad = "092" OrElse facultad = "010" OrElse facultad = "824" Then
            ' The column named nombre_corto is headed Reg. Adm.; it exists for exactly these
            ' codes.
            dgv_datos = Configura_Columna(dgv_datos, "nombre_corto", "Reg. Adm.", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)
        End If

        Return dgv_datos
    End Function

    ''' <summary>
    ''' Applies display settings to one column found by name; the column must exist, since
    ''' Columns.Item with an unknown name throws. Returns the same grid so callers can chain calls
    ''' by assignment.
    ''' </summary>
    Private Function Configura_Columna(ByVal dgv_datos As DataGridView, ByVal col_nombre As String, ByVal encabezado As String, ByVal visible As Boolean, _
                                       ByVal solo_lectura As Boolean, ByVal agregada As Boolean, ByVal align_header As DataGridViewContentAlignment, _
                                       ByVal align_cell As DataGridViewContentAlignment, ByVal col_col As Color, Optional ByVal ancho As Short = 0) As DataGridView
        ' The agregada branch centres the cells whatever align_cell says and ignores align_header
        ' and ancho.
        If agregada Then
            ' The font of the whole grid is reset to Arial 9 on every call.
            dgv_datos.Font = New Font("ARIAL", 9)
            dgv_datos.Columns.Item(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
            dgv_datos.Columns.Item(col_nombre).Visible = visible
            dgv_datos.Columns.Item(col_nombre).HeaderText = encabezado
            dgv_datos.Columns.Item(col_nombre).ReadOnly = solo_lectura
            dgv_datos.Columns.Item(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            dgv_datos.Columns.Item(col_nombre).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Else
            dgv_datos.Font = New Font("ARIAL", 9)
            dgv_datos.Columns.Item(col_nombre).HeaderCell.Style.Alignment = align_header
            dgv_datos.Columns.Item(col_nombre).DefaultCellStyle.Alignment = align_cell
            dgv_datos.Columns.Item(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
            dgv_datos.Columns.Item(col_nombre).Visible = visible
            dgv_datos.Columns.Item(col_nombre).HeaderText = encabezado
            dgv_datos.Columns.Item(col_nombre).ReadOnly = solo_lectura
            ' Width code: 0 fills the free space, 1 fits the header, 2 fits the displayed cells,
            ' any other value sets 100 pixels; the calls that pass 3 get 100.
            If ancho = 0 Then
                dgv_datos.Columns.Item(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ElseIf ancho = 1 Then
                dgv_datos.Columns.Item(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            ElseIf ancho = 2 Then
                dgv_datos.Columns.Item(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            Else
                dgv_datos.Columns.Item(col_nombre).Width = 100
            End If
        End If


        Return dgv_datos
    End Function

    ''' <summary>
    ''' Builds one grid row for an enrolled student and decides whether it is kept. The searches it
    ''' calls share the ByRef flags: mostrar_alumno and mostrar_alumno_por_parcial_ordinario decide
    ''' visibility, and existen_calificaciones records a grade of the chosen type. The totals
    ''' calificaciones, contador_calif and contador_lit, filled by the partial search, feed the
    ''' kardex checks that run after it.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo2(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Short, _
                                                         ByVal DS_Datos As DataSet, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                                         ByRef existen_calificaciones As Boolean, ByVal facultad As String, _
                                                         ByRef cambio_sinodal As Boolean, ByRef contador_extras As Short, ByVal lclave_materia_kardex As ArrayList, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataTable
        Dim renglon As DataRow = Nothing
        Dim mostrar_alumno As Boolean = False
        Dim contador_calif As Short = 0
        Dim calificaciones As Double = 0
        Dim contador_lit As Short = 0
        Dim mostrar_alumno_por_parcial_ordinario As Boolean = False
        ' Reset for each student, since the title search sets it only for a student found in the
        ' change list.
        cambio_sinodal = False

        ' The new row stays detached and is added to the table only at the end, once the show
        ' flags are known.
        renglon = DT_gridview.NewRow
        ' Default number is the position in the enrolment list plus one, e.g. the third enrolment
        ' gets 3; the extraordinary branches renumber it from contador_extras.
        renglon(0) = indice + 1
        renglon("clave_unica") = obj_participantes("clave_unica")
        renglon("nombre_alumno") = obj_participantes("alumno")

        ' Uses the ordinario field; the exam type then decides which searches run and in what
        ' order.
        If ordinario = True Then
            If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO Then

                'Agrego la busqueda de parciales para el ordinario
                renglon = Busca_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, contador_lit, clavePlanEstudios, claveCarrera)
                ' The kardex search runs after the partial search, so any grade it copies
                ' overwrites one written from the partials.
                renglon = Busca_Calificaciones_KardexClaveUnica_Ord2(DS_Datos.Tables(TABLAS.KARDEX), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, facultad, parcialesxmateria, contador_lit, lclave_materia_kardex, obj_participantes, clavePlanEstudios, claveCarrera)
            ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO Then
                renglon = Busca_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, contador_lit, clavePlanEstudios, claveCarrera)
                ' The first test uses the parameter and the rest the field; both hold the same
                ' value, since Preparar_Datos passes the facultad field down.
                If facultad = "009" OrElse Me.facultad = "092" OrElse Me.facultad = "824" OrElse Me.facultad = "010" Then
                    ' For these codes a promedio or ordinary partial from 5 up to 6 also qualifies
                    ' the student, through mostrar_alumno_por_parcial_ordinario.
                    renglon = Busca_Calificaciones_ParcialExtraOrdinarioxClaveUnica(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, _
                                                                                    existen_calificaciones, calificaciones, facultad, mostrar_alumno_por_parcial_ordinario, obj_participantes)
                End If
                ' Receives parcialesxmateria as its num_examenes argument, and the partial totals
                ' by value.
                renglon = Busca_Calificaciones_KardexClaveUnica_Ext2(DS_Datos.Tables(TABLAS.KARDEX), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, facultad, parcialesxmateria, contador_lit, obj_participantes, lclave_materia_kardex, clavePlanEstudios, claveCarrera)

                ' Kept students are numbered by the shared counter: if only the first and third
                ' enrolments qualify, they get 1 and 2.
                If mostrar_alumno OrElse mostrar_alumno_por_parcial_ordinario Then
                    contador_extras = contador_extras + 1
                    renglon(0) = contador_extras
                Else
                    ' A cleared row is skipped by the Nothing check before the table add.
                    renglon = Nothing
                End If

            ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO Then
                renglon = Busca_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, contador_lit, clavePlanEstudios, claveCarrera)
                ' Title exams add the change-of-examiner check, which needs the CAMB_SINOO table
                ' and the form's professor key.
                renglon = Busca_Calificaciones_KardexClaveUnica_Tit2(DS_Datos.Tables(TABLAS.KARDEX), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, facultad, parcialesxmateria, contador_lit, DS_Datos.Tables(TABLAS.CAMB_SINOO), cambio_sinodal, rpe_profesor, obj_participantes, lclave_materia_kardex, clavePlanEstudios, claveCarrera)
            End If

        Else 'Para los grupos de Regularización

            'En la FMVZ no hay ordinario
            If facultad = "009" OrElse Me.facultad = "092" OrElse Me.facultad = "824" OrElse Me.facultad = "010" Then
                ' For these codes only the three partial exam types take the combined partial
                ' path; any other type gets the plain partial search.
                If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_EXTRAORDINARIO OrElse obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO OrElse obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO Then
                    renglon = Busca_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, contador_lit, clavePlanEstudios, claveCarrera)

                    If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_EXTRAORDINARIO Then
                        ' The extraordinary partial grade goes into calificacion; the promedio and
                        ' ordinary partials only feed the show flag.
                        renglon = Busca_Calificaciones_ParcialExtraOrdinarioxClaveUnica(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, _
                                                                                        existen_calificaciones, calificaciones, facultad, mostrar_alumno_por_parcial_ordinario, obj_participantes)
                    ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO OrElse _
                        obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO Then
                        ' Copies the matching promedio or ordinary partial grade and its
                        ' nombre_corto into the row.
                        renglon = Busca_Calificaciones_ParcialesOrdinarioxClaveUnica(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, _
                                                                                        existen_calificaciones, calificaciones, facultad, parcialesxmateria, contador_calif, _
                                                                                        ordinario, obj_participantes, lclave_materia_kardex)
                    End If

                    If Not obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO AndAlso _
                        Not obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO AndAlso _
                        Not obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_EXTRAORDINARIO Then
                        renglon = Busca_Calificaciones_KardexClaveUnica_Ord2(DS_Datos.Tables(TABLAS.KARDEX), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, facultad, parcialesxmateria, contador_lit, lclave_materia_kardex, obj_participantes, clavePlanEstudios, claveCarrera)
                    ElseIf obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_EXTRAORDINARIO Then
                        ' This kardex search only sets flags and writes nothing into the row.
                        renglon = Busca_Calificaciones_KardexClaveUnica(DS_Datos.Tables(TABLAS.KARDEX), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, facultad, parcialesxmateria, contador_lit, obj_participantes, lclave_materia_kardex, clavePlanEstudios, claveCarrera)

                        ' Uses the same running counter as the ordinary extraordinary branch, so
                        ' numbering stays consecutive across kept students.
                        If mostrar_alumno OrElse mostrar_alumno_por_parcial_ordinario Then
                            contador_extras = contador_extras + 1
                            renglon(0) = contador_extras
                        End If
                    Else
                        ' Promedio and ordinary partial types show every student of the group,
                        ' with or without a grade.
                        mostrar_alumno = True
                    End If

                Else
                    renglon = Busca_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, contador_lit, clavePlanEstudios, claveCarrera)
                End If
            Else 'Para las demás facultades
                ' Other codes rely on the partial search alone, which in a regularization group
                ' shows a student only when a partial numbered like the exam type exists.
                renglon = Busca_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(TABLAS.PARCIAL_PUB), obj_participantes("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, mostrar_alumno, calificaciones, contador_calif, contador_lit, clavePlanEstudios, claveCarrera)
            End If

        End If


        ' A row is dropped when neither show flag is set; for faculty "020" it is also dropped
        ' when existen_calificaciones and mostrar_alumno are both False, even if
        ' mostrar_alumno_por_parcial_ordinario is set.
        If (Not mostrar_alumno And Not mostrar_alumno_por_parcial_ordinario) OrElse (Me.facultad = "020" AndAlso Not existen_calificaciones AndAlso Not mostrar_alumno) Then
            If Me.facultad = "020" AndAlso Not existen_calificaciones AndAlso Not mostrar_alumno Then
                renglon = Nothing
            Else
                renglon = Nothing
            End If
        Else
            ' Ordinary groups add rows only for the five exam types that have acta columns; any
            ' other type adds nothing.
            If ordinario Then
                If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse _
                obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO OrElse _
                obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO OrElse _
                obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.REGULARIZACION OrElse _
                obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PASANTIA Then
                    If renglon IsNot Nothing Then
                        ' Empty acta fields become "" and numero_acta 0, the same values
                        ' Regresa_Numero_Fecha_Acta writes when the kardex has none.
                        If (renglon("fecha_acta") Is DBNull.Value) Then
                            renglon("fecha_acta") = ""
                        End If

                        If (renglon("numero_acta") Is DBNull.Value) Then
                            renglon("numero_acta") = 0
                        End If

                        If (renglon("fecha_entrega_calificaciones") Is DBNull.Value) Then
                            renglon("fecha_entrega_calificaciones") = ""
                        End If

                        If (renglon("fecha_modificacion") Is DBNull.Value) Then
                            renglon("fecha_modificacion") = ""
                        End If

                        DT_gridview.Rows.Add(renglon)
                    End If

                End If
            Else
                ' Regularization rows are added as they stand, with no acta columns to fill.
                If Not ordinario Then
                    If renglon IsNot Nothing Then
                        DT_gridview.Rows.Add(renglon)
                    End If
                End If
            End If
        End If

        Return DT_gridview
    End Function

    ''' <summary>
    ''' Scans every partial row for this student. For faculty "020" it sums numeric grades and
    ''' counts partials into the ByRef totals; in regularization groups it copies the partial whose
    ''' number equals the exam type; for "092", "010" and "824" in ordinary groups it fills the
    ''' average, registration and ordinary-exam columns.
    ''' </summary>
    Private Function Busca_Calificaciones_ParcialesxClaveUnica2(ByVal DT_Parciales As DataTable, ByVal clave_unica As String, ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                               ByRef existen_calificaciones As Boolean, _
                                               ByRef mostrar_alumno As Boolean, ByRef calificaciones As Double, ByRef contador_calif As Short, ByRef contador_lit As Short, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataRow
        Try
            If DT_Parciales IsNot Nothing AndAlso DT_Parciales.Rows.Count > 0 Then
                ' Per-call counters; only contador_lit leaves this method, through the caller's
                ' ByRef variable.
                Dim contador_numerador As Short = 0
                Dim contador_dato_error As Short = 0
                Dim calificacion_para_promedio As Short = 0

                For i As Short = 0 To DT_Parciales.Rows.Count - 1

                    ' clave_unica arrives as a String and is compared with the row value under
                    ' late binding.
                    If (DT_Parciales.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.PARCIAL) AndAlso (DT_Parciales.Rows(i)("clave_unica") = clave_unica) Then

                        ' numero_parcial is stored as a Short and compared below with the exam
                        ' type's numeric value.
                        calificacion_para_promedio = DT_Parciales.Rows(i)("numero_parcial")
                        If facultad = "020" Then
                            ' Example: partials "8", "NP" and "7" add 15 to calificaciones, 3 to
                            ' contador_calif and 1 to contador_lit.
                            calificaciones = calificaciones + Acumula_Tipo_Calificacion(DT_Parciales.Rows(i)("calificacion"), contador_lit, contador_numerador, contador_dato_error)
                            contador_calif = contador_calif + 1
                        End If

                        ' Only regularization groups take the grade from a partial here; the row
                        ' numbered like the exam type sets the grade and both flags.
                        If calificacion_para_promedio = obj_tipo_examen AndAlso Not ordinario Then
                            renglon("calificacion") = DT_Parciales.Rows(i)("calificacion")
                            If calificacion_para_promedio = obj_tipo_examen AndAlso Not ordinario Then
                                existen_calificaciones = True
                                mostrar_alumno = True
                            End If
                        End If

                    End If

                    ' The PROMEDIO partial row fills promedio_parcial and, from nombre_corto, the
                    ' registration column, and marks the student as shown.
                    If ((facultad = "092" AndAlso ordinario = True) AndAlso (DT_Parciales.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.PROMEDIO) AndAlso (DT_Parciales.Rows(i)("clave_unica") = clave_unica)) OrElse ((facultad = "010" AndAlso ordinario = True) AndAlso (DT_Parciales.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.PROMEDIO) AndAlso (DT_Parciales.Rows(i)("clave_unica") = clave_unica)) OrElse ((facultad = "824" AndAlso ordinario = True) AndAlso (DT_Parciales.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.PROMEDIO) AndAlso (DT_Parciales.Rows(i)("clave_unica") = clave_unica)) Then

                        renglon("promedio_parcial") = DT_Parciales.Rows(i)("calificacion")
                        renglon("registro_administrativo") = DT_Parciales.Rows(i)("nombre_corto")
                        existen_calificaciones = True

                        mostrar_alumno = True

                        ' With registration EE, ET or RM the ordinary exam is shown as SD, and for
                        ' "010" the grade column too.
                        If (DT_Parciales.Rows(i)("nombre_corto") = "EE" OrElse DT_Parciales.Rows(i)("nombre_corto") = "ET") OrElse DT_Parciales.Rows(i)("nombre_corto") = "RM" Then
                            If facultad = "092" OrElse facultad = "824" Then
                                renglon("examen_ordinario") = "SD"
                            ElseIf facultad = "010" Then
                                renglon("calificacion") = "SD"
                                renglon("examen_ordinario") = "SD"

                            End If
                        End If

                    End If

                    ' Only "092" and "824" copy the ORDINARIO partial grade into examen_ordinario.
                    If ((facultad = "092" AndAlso ordinario = True) AndAlso (DT_Parciales.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.ORDINARIO) AndAlso (DT_Parciales.Rows(i)("clave_unica") = clave_unica)) OrElse ((facultad = "824" AndAlso ordinario = True) AndAlso (DT_Parciales.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.ORDINARIO) AndAlso (DT_Parciales.Rows(i)("clave_unica") = clave_unica)) Then
                        renglon("examen_ordinario") = DT_Parciales.Rows(i)("calificacion")

                        mostrar_alumno = True
                    End If

                Next
            End If
        Catch ex As Exception
            ' After an error the row is returned with whatever had already been written.
            MessageBox.Show("Error al buscar parciales", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return renglon
    End Function

    ''' <summary>
    ''' Extraordinary search in the kardex: an ORDINARIO record that passes
    ''' Valida_Calificacion_ExtraOrdinario2 makes the student eligible, and an EXTRAORDINARIO record
    ''' shows the student with its grade and dates. The totals arrive ByVal, so this search cannot
    ''' change them.
    ''' </summary>
    Private Function Busca_Calificaciones_KardexClaveUnica_Ext2(ByVal DT_Kardex As DataTable, ByVal clave_unica As String, _
                                                                       ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                                                       ByRef existen_calificaciones As Boolean, _
                                                                       ByRef mostrar_alumno As Boolean, ByVal calificaciones As Double, ByVal contador_calif As Short, ByVal facultad As String, _
                                                                       ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal obj_participantes As DataRow, ByVal lclave_materia_kardex As ArrayList, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataRow
        Dim mostrar_extraordinario_aprobado As Boolean = False
        Try
            If DT_Kardex IsNot Nothing AndAlso DT_Kardex.Rows.Count > 0 Then
                For i As Short = 0 To DT_Kardex.Rows.Count - 1
                    ' The subject list holds one key, so each kardex row is compared once.
                    For i_2 As Short = 0 To lclave_materia_kardex.Count - 1
                        'Que coincidan los parametros del plan de estudios que estamos consultando contra el kardex
                        If obj_participantes("clave_unica") = DT_Kardex.Rows(i)("clave_unica") AndAlso obj_participantes("cve_plan_estudios") = DT_Kardex.Rows(i)("cve_plan_estudios") AndAlso obj_participantes("cve_carrera") = DT_Kardex.Rows(i)("cve_carrera") AndAlso obj_participantes("generacion") = DT_Kardex.Rows(i)("generacion") AndAlso lclave_materia_kardex(i_2) = DT_Kardex.Rows(i)("clave_materia") Then
                            Select Case DT_Kardex.Rows(i)("clave_tipo_examen") 'Para el kardex, solo se verifica si cuenta con calificacion
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO
                                    If OBJ_COMUNES_CALIF.Valida_Calificacion_ExtraOrdinario2(DT_Kardex.Rows(i)("calificacion").ToString, contador_calif, num_examenes, contador_lit, calificaciones, Me.facultad, clavePlanEstudios, claveCarrera) Then
                                        mostrar_extraordinario_aprobado = True
                                        mostrar_alumno = True
                                    End If
                                    ' Acta data is copied only from the record whose type equals
                                    ' the requested exam type.
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                        renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                    End If
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO
                                    ' An extraordinary record always shows the student, graded or
                                    ' not.
                                    mostrar_alumno = True
                                    renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                    ' nombre_corto is written only for codes whose table has that
                                    ' column.
                                    If Me.facultad = "020" OrElse Me.facultad = "009" OrElse Me.facultad = "092" Then
                                        renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                    End If
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                        renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                    End If
                                    ' A DBNull field is not Nothing, so it is copied as well;
                                    ' Inserta_Renglones_DataTablexCodigo2 later turns it into ""
                                    ' for ordinary groups.
                                    If Not DT_Kardex.Rows(i)("fecha_entrega_calificaciones") Is Nothing Then
                                        renglon("fecha_entrega_calificaciones") = DT_Kardex.Rows(i)("fecha_entrega_calificaciones")
                                    End If
                                    If Not DT_Kardex.Rows(i)("fecha_modificacion") Is Nothing Then
                                        renglon("fecha_modificacion") = DT_Kardex.Rows(i)("fecha_modificacion")
                                    End If

                            End Select
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
        End Try
        ' An eligible ordinary record counts as a grade for the caller even when the requested
        ' type has no record.
        If mostrar_extraordinario_aprobado Then
            existen_calificaciones = True
        End If

        Return renglon
    End Function

    ''' <summary>
    ''' Title search in the kardex: a failed ordinary record makes the student a title candidate, an
    ''' extraordinary record confirms or withdraws that, and the TITULO record supplies the grade. A
    ''' change of examiner replaces the grade with CS unless this professor is the authorised one.
    ''' </summary>
    Private Function Busca_Calificaciones_KardexClaveUnica_Tit2(ByVal DT_Kardex As DataTable, ByVal clave_unica As String, _
                                                                ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                                                ByRef existen_calificaciones As Boolean, _
                                                                ByRef mostrar_alumno As Boolean, ByVal calificaciones As Double, ByVal contador_calif As Short, ByVal facultad As String, _
                                                                ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal dt_CambiosSinodal As DataTable, _
                                                                ByRef cambio_sinodal As Boolean, ByVal rpe_profesor As String, ByVal obj_participantes As DataRow, ByVal lclave_materia_kardex As ArrayList, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataRow
        Dim mostrar_titulo_reprobado As Boolean = False
        Dim mostrar_titulo_aprobado As Boolean = False
        Dim es_grupo_final As Boolean = False
        Try
            cambio_sinodal = False
            ' Looked up before the kardex loop; es_grupo_final is set only when the student is in
            ' the change list.
            cambio_sinodal = Busca_Alumno_CambioSinodal(dt_CambiosSinodal, clave_unica, rpe_profesor, es_grupo_final)
            If DT_Kardex IsNot Nothing AndAlso DT_Kardex.Rows.Count > 0 Then
                For i As Short = 0 To DT_Kardex.Rows.Count - 1
                    For i_2 As Short = 0 To lclave_materia_kardex.Count - 1
                        'Que coincidan los parametros del plan de estudios que estamos consultando contra el kardex
                        If obj_participantes("clave_unica") = DT_Kardex.Rows(i)("clave_unica") AndAlso obj_participantes("cve_plan_estudios") = DT_Kardex.Rows(i)("cve_plan_estudios") AndAlso obj_participantes("cve_carrera") = DT_Kardex.Rows(i)("cve_carrera") AndAlso obj_participantes("generacion") = DT_Kardex.Rows(i)("generacion") AndAlso lclave_materia_kardex(i_2) = DT_Kardex.Rows(i)("clave_materia") Then
                            Select Case DT_Kardex.Rows(i)("clave_tipo_examen") 'Para el kardex, solo se verifica si cuenta con calificacion
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO
                                    ' True for a failing ordinary grade under
                                    ' Valida_Calificacion_Ordinario_Tit2's rules; the record's
                                    ' id_modalidad_sd is passed along.
                                    If Valida_Calificacion_Ordinario_Tit2(DT_Kardex.Rows(i)("calificacion").ToString, contador_calif, num_examenes, contador_lit, calificaciones, DT_Kardex.Rows(i)("id_modalidad_sd"), clavePlanEstudios, claveCarrera) Then
                                        mostrar_titulo_reprobado = True
                                        mostrar_alumno = True
                                    End If
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                        renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                    End If
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO
                                    ' True for an extraordinary grade below 6, for NP, or for an
                                    ' SD that classifies as a title case.
                                    If Valida_Calificacion_ExtraOrdinario_Tit2(DT_Kardex.Rows(i)("calificacion").ToString, contador_calif, num_examenes, contador_lit, calificaciones, clavePlanEstudios, claveCarrera) Then
                                        mostrar_titulo_aprobado = True
                                        mostrar_alumno = True
                                    Else
                                        ' Withdraws the visibility set by a failed ordinary
                                        ' record; this works only when the ORDINARIO record came
                                        ' earlier in the kardex table.
                                        If mostrar_titulo_reprobado AndAlso mostrar_alumno Then
                                            mostrar_alumno = False
                                        End If
                                    End If
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                        renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                    End If
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO
                                    ' A TITULO record always shows the student.
                                    mostrar_alumno = True
                                    'Cambio de sinodal
                                    If Not cambio_sinodal Then
                                        renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                    Else
                                        ' Under a change of examiner an empty title grade is shown
                                        ' as CS, an existing one as it is.
                                        If DT_Kardex.Rows(i)("calificacion") IsNot DBNull.Value Then
                                            renglon("cambio_sinodal") = "SI"
                                            renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                        Else
                                            renglon("cambio_sinodal") = "SI"
                                            renglon("calificacion") = "CS"
                                        End If
                                    End If
                                    If Me.facultad = "020" OrElse Me.facultad = "009" OrElse Me.facultad = "092" Then
                                        renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                    End If
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                        renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                    End If
                                    If Not DT_Kardex.Rows(i)("fecha_entrega_calificaciones") Is Nothing Then
                                        renglon("fecha_entrega_calificaciones") = DT_Kardex.Rows(i)("fecha_entrega_calificaciones")
                                    End If
                                    If Not DT_Kardex.Rows(i)("fecha_modificacion") Is Nothing Then
                                        renglon("fecha_modificacion") = DT_Kardex.Rows(i)("fecha_modificacion")
                                    End If
                            End Select
                        End If
                    Next
                Next
            End If

            ' After the loop: when this professor is not the authorised one the grade becomes CS
            ' even if one was copied; when it is, the grade stays and the student is shown.
            If cambio_sinodal Then
                If Not es_grupo_final Then
                    renglon("cambio_sinodal") = "SI"
                    renglon("calificacion") = "CS"
                Else
                    If cambio_sinodal AndAlso es_grupo_final Then
                        renglon("cambio_sinodal") = "SI"
                        mostrar_alumno = True
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("Error al buscar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


        Return renglon
    End Function

    ''' <summary>
    ''' Decides whether an ordinary kardex grade fails for title purposes. Codes other than "020",
    ''' "009" and "092" use a numeric limit of 5; those three use 6 for numbers and send SD through
    ''' the Comunes classification. Any conversion error returns False.
    ''' </summary>
    Private Function Valida_Calificacion_Ordinario_Tit2(ByVal calificacion As String, ByVal contador_calif As Short, ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal calificaciones As Double, ByVal id_modalidad_sd As Short, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        Try
            If calificacion.Trim <> "" AndAlso calificacion.Trim.Length > 0 Then
                If facultad <> "020" AndAlso facultad <> "009" AndAlso facultad <> "092" Then
                    If calificacion.Trim <> "NP" AndAlso calificacion.Trim <> "SD" Then
                        ' Example: "4.5" returns True and "5" False; text that is not a number
                        ' throws, and the Catch returns False.
                        If CDbl(calificacion.Trim) < 5 Then
                            Return True
                        End If
                    ElseIf calificacion.Trim = "NP" Then
                        ' NP counts as failed only for these three codes.
                        If facultad = "015" OrElse facultad = "011" OrElse facultad = "018" Then
                            Return True
                        End If
                    End If
                Else
                    ' For these codes an SD grade counts as failed only when Comunes classifies
                    ' the partial totals as TIT.
                    If calificacion.Trim = "SD" Then
                        If ordinario = False Then
                            ' Regularization groups need every partial counted first:
                            ' contador_calif must equal num_examenes, which the callers fill from
                            ' parcialesxmateria.
                            If contador_calif = num_examenes Then

                                If OBJ_COMUNES_CALIF Is Nothing Then
                                    OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                    OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
                                End If
                                ' Codes "009" and "092" use Valida_Tipo_Examen_Medicina, "020"
                                ' uses Valida_Tipo_Examen_Derecho2 with the plan key.
                                If (facultad = "009" OrElse facultad = "092") Then
                                    If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Medicina(contador_lit, calificaciones) = ComunesCalif.Comunes.TIPO_EXAM.TIT Then
                                        Return True
                                    End If
                                Else
                                    If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Derecho2(contador_lit, calificaciones, clavePlanEstudios) = ComunesCalif.Comunes.TIPO_EXAM.TIT Then
                                        Return True
                                    End If
                                End If
                            End If
                        Else
                            If OBJ_COMUNES_CALIF Is Nothing Then
                                OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
                            End If

                            If (facultad = "009" OrElse facultad = "092") Then
                                ' Ordinary groups skip the partial count but never accept
                                ' id_modalidad_sd 4.
                                If id_modalidad_sd <> 4 Then
                                    If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Medicina(contador_lit, calificaciones) = ComunesCalif.Comunes.TIPO_EXAM.TIT Then
                                        Return True
                                    End If
                                End If
                            Else
                                If id_modalidad_sd <> 4 Then
                                    If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Derecho2(contador_lit, calificaciones, clavePlanEstudios) = ComunesCalif.Comunes.TIPO_EXAM.TIT Then
                                        Return True
                                    End If
                                End If
                            End If

                        End If

                    ElseIf calificacion.Trim = "NP" Then
                    Else
                        ' Here failing means below 6; NP falls through to False.
                        If CDbl(calificacion.Trim) < 6 Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' Decides whether an extraordinary kardex grade fails, which for the title search means the
    ''' student still needs the title exam. Only "020" and "009" send SD through the classification;
    ''' every other code, "092" included, uses the plain numeric test.
    ''' </summary>
    Private Function Valida_Calificacion_ExtraOrdinario_Tit2(ByVal calificacion As String, ByVal contador_calif As Short, ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal calificaciones As Double, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        Try
            If calificacion.Trim <> "" AndAlso calificacion.Trim.Length > 0 Then
                If facultad <> "020" AndAlso facultad <> "009" Then
                    If calificacion.Trim <> "NP" AndAlso calificacion.Trim <> "SD" Then
                        ' Example: "5.9" returns True and "6" False.
                        If CDbl(calificacion.Trim) < 6 Then
                            Return True
                        End If
                    ElseIf calificacion.Trim = "NP" Then
                        ' NP counts as failed.
                        Return True
                    End If
                Else
                    If calificacion.Trim = "SD" Then
                        ' SD needs every partial counted before the classification is asked.
                        If contador_calif = num_examenes Then

                            If OBJ_COMUNES_CALIF Is Nothing Then
                                OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
                            End If

                            If (facultad = "009" OrElse facultad = "092") Then
                                If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Medicina(contador_lit, calificaciones) = ComunesCalif.Comunes.TIPO_EXAM.TIT Then
                                    Return True
                                End If
                            Else
                                If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Derecho2(contador_lit, calificaciones, clavePlanEstudios) = ComunesCalif.Comunes.TIPO_EXAM.TIT Then
                                    Return True
                                End If
                            End If
                        End If
                    ElseIf calificacion.Trim = "NP" Then
                        Return True
                    Else
                        If CDbl(calificacion.Trim) < 6 Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ordinary search in the kardex: handles only ORDINARIO records, copying grade, registration
    ''' and acta data and deciding visibility. Faculty "020" runs the Comunes tests; for others the
    ''' grade is always copied, but the student is shown only when the requested exam type is
    ''' ORDINARIO.
    ''' </summary>
    Private Function Busca_Calificaciones_KardexClaveUnica_Ord2(ByVal DT_Kardex As DataTable, ByVal clave_unica As String, _
                                                        ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                                        ByRef existen_calificaciones As Boolean, _
                                                        ByRef mostrar_alumno As Boolean, ByVal calificaciones As Double, ByVal contador_calif As Short, ByVal facultad As String, _
                                                        ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal lclave_materia_kardex As ArrayList, _
                                                        ByVal obj_participantes As DataRow, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataRow

        Try
            ' A new Comunes set to the cycle replaces the shared one on every call, so each
            ' student starts from a fresh object.
            OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
            OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
            If DT_Kardex IsNot Nothing AndAlso DT_Kardex.Rows.Count > 0 Then
                For i As Short = 0 To DT_Kardex.Rows.Count - 1
                    For i_2 As Short = 0 To lclave_materia_kardex.Count - 1
                        'Que coincidan los parametros del plan de estudios que estamos consultando contra el kardex
                        If obj_participantes("clave_unica") = DT_Kardex.Rows(i)("clave_unica") AndAlso obj_participantes("cve_plan_estudios") = DT_Kardex.Rows(i)("cve_plan_estudios") AndAlso obj_participantes("cve_carrera") = DT_Kardex.Rows(i)("cve_carrera") AndAlso obj_participantes("generacion") = DT_Kardex.Rows(i)("generacion") AndAlso lclave_materia_kardex(i_2) = DT_Kardex.Rows(i)("clave_materia") Then
                            ' Only ORDINARIO records are handled; other exam types in the kardex
                            ' are skipped.
                            Select Case DT_Kardex.Rows(i)("clave_tipo_examen") 'Para el kardex, solo se verifica si cuenta con calificacion
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO
                                    If facultad = "020" Then 'Si es de la facultad de lenguas
                                        If OBJ_COMUNES_CALIF.Es_Ordinario(Me.obj_tipo_examen, ordinario) OrElse OBJ_COMUNES_CALIF.Es_Parcial(ordinario) Then
                                            ' With all partials counted, or when Es_Parcial holds,
                                            ' the record is shown directly when Derecho2 gives ORD
                                            ' or Es_Parcial holds and the grade is not SD;
                                            ' otherwise it goes to the printing test below.
                                            If contador_calif = num_examenes OrElse OBJ_COMUNES_CALIF.Es_Parcial(ordinario) Then
                                                If OBJ_COMUNES_CALIF Is Nothing Then
                                                    OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                                    OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
                                                End If
                                                ' A null grade reads as "", so it is not SD.
                                                If (OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Derecho2(contador_lit, calificaciones, clavePlanEstudios) = ComunesCalif.Comunes.TIPO_EXAM.ORD OrElse OBJ_COMUNES_CALIF.Es_Parcial(ordinario)) AndAlso DT_Kardex.Rows(i)("calificacion").ToString.Trim <> "SD" Then
                                                    renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                                    renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                                    existen_calificaciones = True
                                                    mostrar_alumno = True
                                                    renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                                Else
                                                    ' Printing with claveGrado "L" leaves the student
                                                    ' out; otherwise the grade is shown all the same,
                                                    ' with its acta data.
                                                    If Me.impresion = True AndAlso Me.claveGrado = "L" Then
                                                        existen_calificaciones = False
                                                        mostrar_alumno = False
                                                    Else
                                                        renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                                        renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                                        existen_calificaciones = True
                                                        mostrar_alumno = True
                                                        renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                                    End If
                                                End If
                                            Else
                                                If Me.impresion = True AndAlso Me.claveGrado = "L" Then
                                                    existen_calificaciones = False
                                                    mostrar_alumno = False
                                                Else
                                                    renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                                    renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                                    existen_calificaciones = True
                                                    mostrar_alumno = True
                                                    renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                                End If
                                            End If
                                        Else
                                            ' When neither Comunes test holds, the record is
                                            ' copied and shown only for a matching exam type.
                                            renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                            If Me.facultad = "020" OrElse Me.facultad = "009" OrElse Me.facultad = "092" OrElse Me.facultad = "010" OrElse Me.facultad = "824" Then
                                                renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                            End If
                                            If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                                existen_calificaciones = True
                                                mostrar_alumno = True
                                                renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                            End If
                                        End If

                                    Else
                                        ' Other faculties: the grade is always written, but
                                        ' visibility needs obj_tipo_examen to equal ORDINARIO.
                                        renglon("calificacion") = DT_Kardex.Rows(i)("calificacion")
                                        If Me.facultad = "020" OrElse Me.facultad = "009" OrElse Me.facultad = "092" OrElse Me.facultad = "010" OrElse Me.facultad = "824" Then
                                            renglon("nombre_corto") = DT_Kardex.Rows(i)("nombre_corto")
                                        End If
                                        If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                            existen_calificaciones = True
                                            mostrar_alumno = True
                                            renglon = Regresa_Numero_Fecha_Acta(renglon, DT_Kardex.Rows(i))
                                        End If
                                    End If
                                    ' DBNull dates are copied too, since they are not Nothing.
                                    If Not DT_Kardex.Rows(i)("fecha_entrega_calificaciones") Is Nothing Then
                                        renglon("fecha_entrega_calificaciones") = DT_Kardex.Rows(i)("fecha_entrega_calificaciones")
                                    End If
                                    If Not DT_Kardex.Rows(i)("fecha_modificacion") Is Nothing Then
                                        renglon("fecha_modificacion") = DT_Kardex.Rows(i)("fecha_modificacion")
                                    End If
                                    ' Exit For leaves only the subject loop; the outer loop goes
                                    ' on, so a later ORDINARIO record for the same student
                                    ' overwrites these values.
                                    Exit For
                            End Select
                        End If

                    Next
                Next
            End If
        Catch ex As Exception

        End Try
        Return renglon

    End Function

    ''' <summary>
    ''' Copies the acta date and number from a kardex record into the grid row, trimmed. A missing,
    ''' null or blank value gives "" for the date and 0 for the number, so after this call the acta
    ''' columns hold no DBNull.
    ''' </summary>
    Private Function Regresa_Numero_Fecha_Acta(ByVal renglon As DataRow, ByVal obj_row As DataRow) As DataRow
        If obj_row("fecha_acta") IsNot Nothing AndAlso obj_row("fecha_acta") IsNot DBNull.Value AndAlso CStr(obj_row("fecha_acta")).Trim <> "" Then
            renglon("fecha_acta") = CStr(obj_row("fecha_acta")).Trim
        Else
            renglon("fecha_acta") = ""
        End If
        If obj_row("numero_acta") IsNot Nothing AndAlso obj_row("numero_acta") IsNot DBNull.Value AndAlso CStr(obj_row("numero_acta")).Trim <> "" Then
            ' Example: " 123 " is stored as "123"; the column is a String, so the fallback 0 is
            ' stored as "0".
            renglon("numero_acta") = CStr(obj_row("numero_acta")).Trim
        Else
            renglon("numero_acta") = 0
        End If

        Return renglon
    End Function

    ''' <summary>
    ''' Finds numero_examenes for the subject, taking the first matching row. An empty or missing
    ''' table sets -1 and returns False; a table without a matching row returns True and leaves
    ''' num_examenes as it was.
    ''' </summary>
    Private Function Regresa_Num_Examenes(ByVal DT_Materias As DataTable, ByVal clave_materia As String, ByRef num_examenes As Short) As Boolean
        If DT_Materias IsNot Nothing AndAlso DT_Materias.Rows.Count > 0 Then
            For i As Short = 0 To DT_Materias.Rows.Count - 1
                If clave_materia = CStr(DT_Materias.Rows(i)("clave_materia")) Then
                    num_examenes = DT_Materias.Rows(i)("numero_examenes")
                    Exit For
                End If
            Next
        Else
            num_examenes = -1
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks that the requested exam type exists for a subject with this many exams.
    ''' Regularization groups, the REGULARIZACION and PASANTIA types and codes "009" and "092"
    ''' always pass; otherwise each extra exam unlocks the next type.
    ''' </summary>
    Private Function TipoExamen_vs_NumExamenes(ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal num_examenes As Short) As Boolean
        If ordinario = False Then
            Return True 'Los grupos por captura no tiene ordinario
        Else
            If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.REGULARIZACION OrElse _
            obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PASANTIA Then
                Return True
            Else
                If facultad = "009" OrElse facultad = "092" Then
                    Return True
                ElseIf num_examenes = 1 AndAlso obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO Then
                    Return True
                ElseIf num_examenes = 2 AndAlso (obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO) Then
                    Return True
                ElseIf num_examenes = 3 AndAlso (obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO OrElse obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Classifies one partial grade and returns its numeric value. NA, AC, NADA and blank count as
    ''' errors and NP and SD as literals, both returning 0; a number is counted in cont_num and
    ''' returned. Example: "8.5" returns 8.5, while "x" fails to convert and counts as an error.
    ''' </summary>
    Friend Function Acumula_Tipo_Calificacion(ByVal calificacion As String, ByRef cont_literal As Short, ByRef cont_num As Short, ByRef cont_error As Short) As Double
        Try
            If calificacion.Trim.ToUpper = "NA" OrElse calificacion.Trim.ToUpper = "AC" OrElse calificacion.Trim.ToUpper = "NADA" OrElse calificacion.Trim = "" Then
                cont_error = cont_error + 1
                Return 0
            End If
            If calificacion.Trim.ToUpper = "NP" OrElse calificacion.Trim.ToUpper = "SD" Then
                cont_literal = cont_literal + 1
                Return 0
            End If
            ' The parsed Double is stored back into the String parameter and converted again on
            ' return.
            calificacion = CDbl(calificacion.Trim)
            cont_num = cont_num + 1
            Return calificacion
        Catch ex As Exception
            cont_error = cont_error + 1
        End Try
        Return 0
    End Function

#End Region


#Region "Pasantia"

    ''' <summary>
    ''' Pasantia load for one student key: queries the pasantia data with the form's plan, career
    ''' and generation, validates it, and returns the bound table, or Nothing when the query returns
    ''' nothing or validation fails.
    ''' </summary>
    Public Function Cargar_dll(ByVal cve_unica As String) As DataTable

        Dim ds_datos As New DataSet

        ' Calls the two-argument Cargar_Datos of this region, not the capture one.
        If Cargar_Datos(ds_datos, cve_unica) Then
            If ValidaDatos(ds_datos) = True Then
                Return dgv_datos.DataSource
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The tables are read by their PASANTIA positions. CREDMAT must have at least one row,
    ''' because Rows(0) is read directly.
    ''' </summary>
    Private Function ValidaDatos(ByVal ds_datos As DataSet) As Boolean
        ' Modality 1 has two paths. While optional credits remain, every subject of MATERIAST_NP
        ' with aplica_pasantia = 1 is a candidate. Once they are complete, only the mandatory
        ' subjects (clave_tipo = 1) of MATERIASOB_NP are candidates. Any other modality always uses
        ' MATERIAST_NP.
        If ds_datos.Tables(PASANTIA.CREDMAT).Rows(0)("id_modalidad_planestudios") = 1 Then
            If ValidarCreditos(ds_datos.Tables(PASANTIA.CREDMAT), ds_datos.Tables(PASANTIA.DATFACULTAD)) Then 'Se verifica si aún tiene cupo para las materias optativas
                'Línea de plan actual
                Dim lmaterias_pasantia As ArrayList
                ' Candidates come from MATERIAST_NP; Nothing means none, or more than three, and
                ' the whole check fails.
                lmaterias_pasantia = ValidarNumMateriasPasantia(ds_datos.Tables(PASANTIA.MATERIAST_NP), False)
                If lmaterias_pasantia IsNot Nothing Then

                    If ValidaPlanEstudiosActual(ds_datos.Tables(PASANTIA.PLANANTERIOR), lmaterias_pasantia, ds_datos.Tables(PASANTIA.REQUISITOS), ds_datos.Tables(PASANTIA.REVALIDACIONES), ds_datos.Tables(PASANTIA.MATERIAS_P)) Then
                        ' The table is bound before Prepara_Columnas_DataGridView so that its
                        ' named columns exist in the grid.
                        Dim dt_datagrid As DataTable
                        dt_datagrid = Crea_Columnas_DataTablexCodigo()
                        dgv_datos.DataSource = Nothing
                        dgv_datos.DataSource = dt_datagrid
                        dgv_datos = Prepara_Columnas_DataGridView(dgv_datos)
                        ' Only candidates marked requisito_pasado = 1 become rows.
                        dt_datagrid = InsertaMateriasPasantia(lmaterias_pasantia, ds_datos.Tables(PASANTIA.MATERIAST_NP), dt_datagrid)
                        Return True
                    End If

                End If
            Else 'Se termino el plan, se procede a calificar materias obligatorias
                Dim lmaterias_pasantia As ArrayList
                lmaterias_pasantia = ValidarNumMateriasPasantia(ds_datos.Tables(PASANTIA.MATERIASOB_NP), True)
                If lmaterias_pasantia IsNot Nothing Then
                    If ValidaPlanEstudiosActual(ds_datos.Tables(PASANTIA.PLANANTERIOR), lmaterias_pasantia, ds_datos.Tables(PASANTIA.REQUISITOS), ds_datos.Tables(PASANTIA.REVALIDACIONES), ds_datos.Tables(PASANTIA.MATERIAS_P)) Then
                        Dim dt_datagrid As DataTable
                        dt_datagrid = Crea_Columnas_DataTablexCodigo()
                        dgv_datos.DataSource = Nothing
                        dgv_datos.DataSource = dt_datagrid
                        dgv_datos = Prepara_Columnas_DataGridView(dgv_datos)
                        ' Candidates came from MATERIASOB_NP, but names are looked up in
                        ' MATERIAST_NP; a candidate missing there adds no row.
                        dt_datagrid = InsertaMateriasPasantia(lmaterias_pasantia, ds_datos.Tables(PASANTIA.MATERIAST_NP), dt_datagrid)
                        Return True
                    End If
                End If
            End If
        Else 'Para los alumnos de un solo plan de estudios. (AREAS BÁSICAS)
            Dim lmaterias_pasantia As ArrayList
            lmaterias_pasantia = ValidarNumMateriasPasantia(ds_datos.Tables(PASANTIA.MATERIAST_NP), False)
            If lmaterias_pasantia IsNot Nothing Then
                If ValidaPlanEstudiosActual(ds_datos.Tables(PASANTIA.PLANANTERIOR), lmaterias_pasantia, ds_datos.Tables(PASANTIA.REQUISITOS), ds_datos.Tables(PASANTIA.REVALIDACIONES), ds_datos.Tables(PASANTIA.MATERIAS_P)) Then
                    Dim dt_datagrid As DataTable
                    dt_datagrid = Crea_Columnas_DataTablexCodigo()
                    dgv_datos.DataSource = Nothing
                    dgv_datos.DataSource = dt_datagrid
                    dgv_datos = Prepara_Columnas_DataGridView(dgv_datos)
                    dt_datagrid = InsertaMateriasPasantia(lmaterias_pasantia, ds_datos.Tables(PASANTIA.MATERIAST_NP), dt_datagrid)
                    Return True
                End If
            End If
        End If
        ' On every failure path the grid is left as it was, and Cargar_dll returns Nothing.
        Return False
    End Function

    ''' <summary>
    ''' Adds one row for each candidate marked requisito_pasado = 1, taking the subject name from
    ''' every row of dt_materias with the same key.
    ''' </summary>
    Private Function InsertaMateriasPasantia(ByVal lmaterias_pasantia As ArrayList, ByVal dt_materias As DataTable, ByVal DT_datagrid As DataTable) As DataTable
        For i As Short = 0 To lmaterias_pasantia.Count - 1
            Dim o_materia As MATPASANTIA = lmaterias_pasantia(i)
            ' Rows are numbered by list position, so skipped candidates leave gaps: if only the
            ' first and third pass, they are numbered 1 and 3.
            If o_materia.requisito_pasado = 1 Then
                For j As Short = 0 To dt_materias.Rows.Count - 1
                    ' Every row with the key is added, so duplicate keys in dt_materias give
                    ' duplicate rows.
                    If o_materia.clave_materia = dt_materias.Rows(j)("clave_materia") Then
                        DT_datagrid = Inserta_Renglones_DataTablexCodigo(dt_materias.Rows(j), DT_datagrid, i)
                    End If
                Next
            End If
        Next
        Return DT_datagrid
    End Function

    ''' <summary>
    ''' descripcion is left empty, which its column allows.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Short) As DataTable
        Dim renglon As DataRow = Nothing

        renglon = DT_gridview.NewRow
        renglon(0) = indice + 1
        ' clave_materia is an Int64 column, so the key must convert to a whole number.
        renglon("clave_materia") = obj_participantes("clave_materia")
        renglon("materia") = obj_participantes("materia")
        DT_gridview.Rows.Add(renglon)
        Return DT_gridview
    End Function

    Private Function ValidaPlanEstudiosActual(ByVal dt_planestudios As DataTable, ByVal lmaterias_pasantia As ArrayList, ByVal dt_requisitos As DataTable, ByVal dt_revalidaciones As DataTable, ByVal dt_materias As DataTable) As Boolean 'Se validan las revalidaciones primero con respecto a los requistos (en ese orden) solo si el alumno se encuentra en su plan actual
        ' The first cell of PLANANTERIOR decides the path; 0 adds the revalidation check before
        ' the requisites.
        If dt_planestudios.Rows(0)(0) = 0 Then
            ' Requisites are checked only when ValidaRevalidaciones returns False.
            If Not ValidaRevalidaciones(lmaterias_pasantia, dt_revalidaciones) Then 'Se valida primero si tiene revalidaciones que lo exentan de algún requisito
                If ValidaMateriasRequisito(lmaterias_pasantia, dt_requisitos, dt_materias) Then 'Se valida si le faltan requisitos
                    Return True
                End If
            End If
        Else 'Valida solo con respecto a los requisitos
            ' Any other value checks the requisites only.
            If ValidaMateriasRequisito(lmaterias_pasantia, dt_requisitos, dt_materias) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Marks each candidate without a revalidation whose requisites have all been passed, comparing
    ''' requisite keys with the passed subjects in dt_materias, and returns True when at least one
    ''' candidate is marked. Without requisite rows nothing is marked, and since candidates start at
    ''' requisito_pasado 0 the result is False.
    ''' </summary>
    Private Function ValidaMateriasRequisito(ByRef lmaterias_pasantia As ArrayList, ByVal dt_requisitos As DataTable, ByVal dt_materias As DataTable) As Boolean 'Valida que el alumno haya pasado la materia obligatoria, junto con sus materias requisito
        Dim num_requisitos As Short = 0
        Dim num_requisitos_pasado As Short = 0
        Dim num_requisitos_materia As Short = 0

        If dt_requisitos IsNot Nothing AndAlso dt_requisitos.Rows.Count > 0 Then
            For j As Short = 0 To lmaterias_pasantia.Count - 1
                ' Candidates with a revalidation are skipped and stay unmarked.
                If CType(lmaterias_pasantia(j), MATPASANTIA).tiene_revalidacion = 0 Then 'No tiene revalidaciones
                    ' Example: a subject with two requisite rows is marked once both requisite
                    ' keys appear among the passed subjects; with only one passed the count stays
                    ' 1 and it is not marked.
                    num_requisitos_materia = BuscaNumMateriasRequisito(CType(lmaterias_pasantia(j), MATPASANTIA).clave_materia, dt_requisitos)
                    num_requisitos_pasado = 0
                    For k As Short = 0 To dt_requisitos.Rows.Count - 1
                        If CType(lmaterias_pasantia(j), MATPASANTIA).clave_materia = dt_requisitos.Rows(k)("clave_materia") Then 'Encontró esa materia en la consulta
                            For l As Short = 0 To dt_materias.Rows.Count - 1
                                If dt_requisitos.Rows(k)("clave_materia_requisito") = dt_materias.Rows(l)("clave_materia") Then 'Encontro esa materia requisito dentro de las materias pasadas por el alumno
                                    num_requisitos_pasado = num_requisitos_pasado + 1
                                End If
                            Next
                            ' The passed requisites of the subject are counted across its
                            ' requisite rows. Once all of them are passed, the subject is marked.
                            If num_requisitos_pasado = num_requisitos_materia Then
                                ' ModificarLista stores the changed copy back in the list, because
                                ' MATPASANTIA is a structure.
                                ModificarLista(lmaterias_pasantia, CType(lmaterias_pasantia(j), MATPASANTIA).clave_materia, 1, False)
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' A single marked candidate is enough for True.
        For i As Short = 0 To lmaterias_pasantia.Count - 1 'Para saber si le sobró alguna materia aún con basura en su certificado original
            If CType(lmaterias_pasantia(i), MATPASANTIA).requisito_pasado = 1 Then 'Ya pasó los requistos
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Counts the requisite rows for a subject, that is, how many requisites it has; 0 when it has
    ''' none.
    ''' </summary>
    Private Function BuscaNumMateriasRequisito(ByVal clave_materia As String, ByVal dt_requisito As DataTable) As Short
        Dim i_materia As Short = 0
        For i As Short = 0 To dt_requisito.Rows.Count - 1
            If dt_requisito.Rows(i)("clave_materia") = clave_materia Then
                i_materia = i_materia + 1
            End If
        Next
        Return i_materia
    End Function

    ''' <summary>
    ''' Returns True when there are no revalidation rows, or when at least one listed subject got a
    ''' revalidation, marked by tiene_revalidacion = 1.
    ''' </summary>
    Private Function ValidaRevalidaciones(ByRef lmaterias_pasantia As ArrayList, ByVal dt_revalidaciones As DataTable) As Boolean 'valida que no haya hecho revalidaciones por materia
        If dt_revalidaciones IsNot Nothing AndAlso dt_revalidaciones.Rows.Count > 0 Then 'Primero busca en revalidaciones del alumno si tiene materias pasadas
            For i As Short = 0 To lmaterias_pasantia.Count - 1
                For j As Short = 0 To dt_revalidaciones.Rows.Count - 1
                    ' A candidate matches when its key equals clave_materia_revalidada.
                    If CType(lmaterias_pasantia(i), MATPASANTIA).clave_materia = dt_revalidaciones.Rows(j)("clave_materia_revalidada") Then 'Encontró la materia revalidada junto con su materia requisito
                        ' Marks it through ModificarLista so the change reaches the list itself.
                        ModificarLista(lmaterias_pasantia, CType(lmaterias_pasantia(i), MATPASANTIA).clave_materia, 1, True)
                    End If
                Next
            Next
        Else 'El alumno no cuenta con revalidaciones
            Return True
        End If
        For i As Short = 0 To lmaterias_pasantia.Count - 1
            ' Any candidate marked in the loop above makes the result True.
            If CType(lmaterias_pasantia(i), MATPASANTIA).tiene_revalidacion <> 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sets one flag on every list entry with the given key: revalidacion True writes
    ''' tiene_revalidacion, False writes requisito_pasado. The list is changed in place, since
    ''' ArrayList is a reference type, and the same list is returned.
    ''' </summary>
    Private Function ModificarLista(ByVal lmaterias_pasantia As ArrayList, ByVal clave_materia As String, ByVal valor_nuevo As Short, ByVal revalidacion As Boolean) As ArrayList
        For i As Short = 0 To lmaterias_pasantia.Count - 1
            If CType(lmaterias_pasantia(i), MATPASANTIA).clave_materia = clave_materia Then
                ' Reading the entry yields a copy of the structure, so the copy is changed and
                ' then reinserted.
                Dim oMAT As MATPASANTIA = lmaterias_pasantia(i)
                lmaterias_pasantia.RemoveAt(i)
                If revalidacion Then
                    oMAT.tiene_revalidacion = valor_nuevo
                Else
                    oMAT.requisito_pasado = valor_nuevo
                End If

                ' Inserting at i keeps the entry's position, so the loop index stays valid and
                ' later entries with the same key are still visited.
                lmaterias_pasantia.Insert(i, oMAT)
            End If
        Next
        Return lmaterias_pasantia
    End Function

    ''' <summary>
    ''' Collects candidates with aplica_pasantia = 1, and also requires clave_tipo = 1 when
    ''' solo_obligatorias is set. No candidates, or more than three, give Nothing; four candidates,
    ''' for example, reject the student.
    ''' </summary>
    Private Function ValidarNumMateriasPasantia(ByVal dt_materias As DataTable, ByVal solo_obligatorias As Boolean) As ArrayList 'Valida que esten presentes las 3 materias de pasantias
        Dim num_materias As Short = 0
        Dim num_optativas As Short = 0
        Dim lmaterias_pasantia As New ArrayList

        For i As Short = 0 To dt_materias.Rows.Count - 1
            If solo_obligatorias Then
                ' With solo_obligatorias, rows whose clave_tipo is not 1 are skipped before
                ' aplica_pasantia is tested.
                If dt_materias.Rows(i)("clave_tipo") = 1 Then
                    If dt_materias.Rows(i)("aplica_pasantia") = 1 Then
                        num_materias = num_materias + 1
                        ' Each candidate starts with no revalidation and its requisites not yet
                        ' passed.
                        lmaterias_pasantia.Add(New MATPASANTIA(dt_materias.Rows(i)("clave_materia"), 0, 0))
                    Else
                        num_optativas = num_optativas + 1
                    End If
                End If
            Else
                If dt_materias.Rows(i)("aplica_pasantia") = 1 Then
                    num_materias = num_materias + 1
                    lmaterias_pasantia.Add(New MATPASANTIA(dt_materias.Rows(i)("clave_materia"), 0, 0))
                Else
                    num_optativas = num_optativas + 1
                End If
            End If
        Next

        If lmaterias_pasantia IsNot Nothing Then
            If lmaterias_pasantia.Count = 0 OrElse lmaterias_pasantia.Count > 3 Then
                Return Nothing
            End If
        End If

        Return lmaterias_pasantia

    End Function

    ''' <summary>
    ''' Compares the passed optional credits of the faculty data with the credits the plan requires,
    ''' both from their first rows. Example: 20 passed of 24 returns True, credits still pending; 24
    ''' or more returns False.
    ''' </summary>
    Private Function ValidarCreditos(ByVal dt_num_creditos As DataTable, ByVal dt_dat_facultad As DataTable) As Boolean
        If dt_dat_facultad.Rows(0)("creditos_optativos_pasados") >= dt_num_creditos.Rows(0)("CreditosOptativosCursar") Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Configures the four pasantia columns the same way as the grade grid; descripcion gets the
    ''' fixed 100-pixel width.
    ''' </summary>
    Private Function Prepara_Columnas_DataGridView(ByVal dgv_datos As DataGridView) As DataGridView
        dgv_datos = Configura_Columna(dgv_datos, "numero", "Num.", True, True, True, DataGridViewContentAlignment.NotSet, DataGridViewContentAlignment.MiddleCenter, Color.White)
        dgv_datos = Configura_Columna(dgv_datos, "clave_materia", "Clave Materia", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
        dgv_datos = Configura_Columna(dgv_datos, "materia", "Materia", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, Color.White)
        dgv_datos = Configura_Columna(dgv_datos, "descripcion", "Descripcion", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 3)

        Return dgv_datos
    End Function

    ''' <summary>
    ''' Schema of the pasantia list: number, subject key, subject name and an optional description.
    ''' </summary>
    Private Function Crea_Columnas_DataTablexCodigo() As DataTable
        Dim dt As New DataTable("Datos")
        Dim column As DataColumn = Nothing

        'Número
        column = New DataColumn("numero")
        column.DataType = Type.GetType("System.Int16")
        column.AllowDBNull = False
        column.ReadOnly = False
        dt.Columns.Add(column)

        'clave_materia
        column = New DataColumn("clave_materia")
        column.DataType = Type.GetType("System.Int64")
        column.AllowDBNull = False
        column.ReadOnly = False
        dt.Columns.Add(column)

        'nombre del materia
        column = New DataColumn("materia")
        column.DataType = Type.GetType("System.String")
        column.AllowDBNull = False
        column.ReadOnly = False
        dt.Columns.Add(column)

        'descripción
        column = New DataColumn("descripcion")
        column.DataType = Type.GetType("System.String")
        column.AllowDBNull = True
        column.ReadOnly = False
        dt.Columns.Add(column)

        Return dt
    End Function

    ''' <summary>
    ''' Uses the form fields clave_plan, clave_carrera and generacion, which must be set before the
    ''' call. An empty MATERIAS_P table turns the result into Nothing and False.
    ''' </summary>
    Private Function Cargar_Datos(ByRef DS_Datos As DataSet, ByVal clave_unica As String) As Boolean

        ' The connection is rebuilt from the settings string; Consulta_Datos_Pasantia_BD opens and
        ' closes it.
        sqlconexion = New SqlClient.SqlConnection(My.Settings.conexion)
        DS_Datos = Consulta_Datos_Pasantia_BD(clave_plan, clave_carrera, clave_unica, generacion)


        ' MATERIAS_P is table 0, and a DataSet is returned only when it has at least one table, so
        ' this test always finds it.
        If DS_Datos Is Nothing OrElse DS_Datos.Tables(PASANTIA.MATERIAS_P).Rows.Count = 0 Then
            DS_Datos = Nothing
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs the Consulta_Datos_Pasantia2 procedure and returns every result set in one DataSet, in
    ''' the order the PASANTIA enum indexes them. Errors show a message and give Nothing, as does a
    ''' result with no tables.
    ''' </summary>
    Private Function Consulta_Datos_Pasantia_BD(ByVal plan As String, ByVal carrera As String, ByVal clave_unica As String, ByVal generacion As Short) As DataSet
        Dim adaptador As New SqlClient.SqlDataAdapter("Consulta_Datos_Pasantia2", sqlconexion)
        Dim conj_datos As DataSet = Nothing
        adaptador.SelectCommand.CommandType = CommandType.StoredProcedure
        'Para pasantias
        adaptador.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
        ' The key arrives as a String for an Int parameter, so it must be numeric; a conversion
        ' failure surfaces at Fill and is caught below.
        adaptador.SelectCommand.Parameters.Item("@clave_unica").Value = clave_unica
        adaptador.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
        ' The plan key is also a String sent as Int, with the same requirement.
        adaptador.SelectCommand.Parameters.Item("@plan").Value = plan
        adaptador.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
        adaptador.SelectCommand.Parameters.Item("@carrera").Value = carrera
        adaptador.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
        adaptador.SelectCommand.Parameters.Item("@generacion").Value = generacion

        Try
            sqlconexion.Open()
            conj_datos = New DataSet
            adaptador.Fill(conj_datos)
            ' On the success path the adapter is disposed and the connection closed before
            ' returning.
            adaptador.Dispose()
            sqlconexion.Close()
            If conj_datos IsNot Nothing AndAlso conj_datos.Tables.Count > 0 Then
                Return conj_datos
            End If
        Catch ex As Exception
            MessageBox.Show("Error al consultar datos de pasantía", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached after an error or an empty result; closes the connection if the error left it
        ' open.
        If sqlconexion.State = ConnectionState.Open Then
            sqlconexion.Close()
        End If
        adaptador.Dispose()
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks the student up in the change-of-examiner table. The first row with the student's key
    ''' decides: es_grupo_final is True when this professor is the authorised one. Returns False,
    ''' leaving es_grupo_final unchanged, when the student is not listed or the table is empty.
    ''' </summary>
    Private Function Busca_Alumno_CambioSinodal(ByVal dt_CambiosSinodal As DataTable, ByVal clave_unica As String, ByVal rpe_profesor As String, ByRef es_grupo_final As Boolean) As Boolean
        If dt_CambiosSinodal IsNot Nothing AndAlso dt_CambiosSinodal.Rows.Count > 0 Then
            For i As Short = 0 To dt_CambiosSinodal.Rows.Count - 1
                If dt_CambiosSinodal.Rows(i)("clave_unica") = clave_unica Then
                    If rpe_profesor <> dt_CambiosSinodal.Rows(i)("rpe_profesor_autorizado") Then
                        es_grupo_final = False
                    Else
                        es_grupo_final = True
                    End If
                    Return True
                End If
            Next
        End If
        Return False
    End Function
#End Region

#Region "Consulta"

    ''' <summary>
    ''' For the regularization partial types, copies the partial record whose student, subject and
    ''' type match into calificacion and nombre_corto. When no grade was found and the group is
    ''' ordinary with a promedio or ordinary partial type, it classifies the partial totals with
    ''' Valida_Tipo_Examen_Promedio_Parcial and writes SD with a registration code.
    ''' </summary>
    Private Function Busca_Calificaciones_ParcialesOrdinarioxClaveUnica(ByVal DT_ParcialesOrdinarios As DataTable, ByVal clave_unica As String, ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                               ByRef existen_calificaciones As Boolean, ByVal calificaciones As Double, ByVal facultad As String, ByVal num_examenes As Short, ByVal contador_calif As Short, ByVal ordinario As Boolean, _
                                               ByVal obj_participantes As DataRow, ByVal lclave_materia_kardex As ArrayList) As DataRow
        If OBJ_COMUNES_CALIF Is Nothing Then
            OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
            OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
        End If

        Try
            If DT_ParcialesOrdinarios IsNot Nothing AndAlso DT_ParcialesOrdinarios.Rows.Count > 0 Then
                For i As Short = 0 To DT_ParcialesOrdinarios.Rows.Count - 1
                    For j As Short = 0 To lclave_materia_kardex.Count - 1
                        ' The type must equal the requested one, so existen_calificaciones is set
                        ' for any matching row.
                        If obj_participantes("clave_unica") = DT_ParcialesOrdinarios.Rows(i)("clave_unica") AndAlso lclave_materia_kardex(j) = DT_ParcialesOrdinarios.Rows(i)("clave_materia") AndAlso obj_tipo_examen = DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") Then
                            ' Promedio, ordinary and extraordinary partials are copied the same
                            ' way; the last matching row wins.
                            If (DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.PROMEDIO) Then
                                renglon("calificacion") = DT_ParcialesOrdinarios.Rows(i)("calificacion")
                                renglon("nombre_corto") = DT_ParcialesOrdinarios.Rows(i)("nombre_corto")
                                If DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = obj_tipo_examen Then
                                    existen_calificaciones = True
                                End If
                            ElseIf DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.ORDINARIO Then
                                renglon("calificacion") = DT_ParcialesOrdinarios.Rows(i)("calificacion")
                                renglon("nombre_corto") = DT_ParcialesOrdinarios.Rows(i)("nombre_corto")
                                If DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = obj_tipo_examen Then
                                    existen_calificaciones = True
                                End If
                            ElseIf DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.EXTRAORDINARIO Then
                                renglon("calificacion") = DT_ParcialesOrdinarios.Rows(i)("calificacion")
                                renglon("nombre_corto") = DT_ParcialesOrdinarios.Rows(i)("nombre_corto")
                                existen_calificaciones = True
                                'Si fuera PARCIAL EXTRAORDINARIO solo para saber si debe de salir o no
                                If DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = obj_tipo_examen Then
                                    existen_calificaciones = True
                                End If
                            End If
                        End If
                    Next

                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error al buscar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If Not existen_calificaciones Then
            If ordinario AndAlso (Me.obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO OrElse Me.obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO) Then
                ' The classification runs only after every partial has been counted.
                If contador_calif = num_examenes Then

                    Dim tipo_examen As TIPO_EXAM
                    ' This result uses the form's own TIPO_EXAM enum.
                    tipo_examen = OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Promedio_Parcial(num_examenes, calificaciones)
                    If tipo_examen = TIPO_EXAM.ORDINARIO Then
                    Else
                        If Me.obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_PROMEDIO Then
                            renglon("promedio_parcial") = "SD"
                            If tipo_examen = TIPO_EXAM.EXT Then
                                renglon("nombre_corto") = ComunesCalif.Comunes.TIPO_SD.ET

                            ElseIf tipo_examen = TIPO_EXAM.TIT Then
                                renglon("reg_adm_promedio_parcial") = ComunesCalif.Comunes.TIPO_SD.EE

                            ElseIf tipo_examen = TIPO_EXAM.REG OrElse tipo_examen = TIPO_EXAM.DER Then
                                renglon("reg_adm_promedio_parcial") = ComunesCalif.Comunes.TIPO_SD.RM

                            Else
                                renglon("reg_adm_promedio_parcial") = ComunesCalif.Comunes.TIPO_SD.RM

                            End If
                        ElseIf Me.obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
                            renglon("parcial_ordinario") = "SD"
                            If tipo_examen = TIPO_EXAM.EXT Then
                                renglon("nombre_corto") = ComunesCalif.Comunes.TIPO_SD.ET

                            ElseIf tipo_examen = TIPO_EXAM.TIT Then
                                renglon("nombre_corto") = ComunesCalif.Comunes.TIPO_SD.EE

                            ElseIf tipo_examen = TIPO_EXAM.REG OrElse tipo_examen = TIPO_EXAM.DER Then
                                renglon("nombre_corto") = ComunesCalif.Comunes.TIPO_SD.RM

                            Else
                                renglon("nombre_corto") = ComunesCalif.Comunes.TIPO_SD.RM

                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return renglon
    End Function

    ''' <summary>
    ''' Scans the student's partial records: a promedio or ordinary partial from 5 up to 6 sets
    ''' mostrar_alumno_por_parcial_ordinario, and an extraordinary partial is copied into
    ''' calificacion, the last one winning.
    ''' </summary>
    Private Function Busca_Calificaciones_ParcialExtraOrdinarioxClaveUnica(ByVal DT_ParcialesOrdinarios As DataTable, ByVal clave_unica As String, ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                               ByRef existen_calificaciones As Boolean, ByVal calificaciones As Double, ByVal facultad As String, ByRef mostrar_alumno_por_parcial_ordinario As Boolean, _
                                               ByVal obj_participantes As DataRow) As DataRow
        Try
            If DT_ParcialesOrdinarios IsNot Nothing AndAlso DT_ParcialesOrdinarios.Rows.Count > 0 Then
                For i As Short = 0 To DT_ParcialesOrdinarios.Rows.Count - 1
                    If obj_participantes("clave_unica") = DT_ParcialesOrdinarios.Rows(i)("clave_unica") Then

                        ' Both tests pass the raw value to
                        ' Valida_Calificacion_ExtraOrdinario_Licenciatura; a DBNull grade fails to
                        ' convert, and the Catch shows the error message.
                        If DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.PROMEDIO Then
                            If Valida_Calificacion_ExtraOrdinario_Licenciatura(DT_ParcialesOrdinarios.Rows(i)("calificacion")) Then
                                mostrar_alumno_por_parcial_ordinario = True
                            End If

                        ElseIf DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.ORDINARIO Then
                            If Valida_Calificacion_ExtraOrdinario_Licenciatura(DT_ParcialesOrdinarios.Rows(i)("calificacion")) Then
                                mostrar_alumno_por_parcial_ordinario = True
                            End If

                        ElseIf DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = ComunesCalif.Comunes.TEXAMENPARCIAL.EXTRAORDINARIO Then
                            renglon("calificacion") = DT_ParcialesOrdinarios.Rows(i)("calificacion")

                            'Si fuera PARCIAL EXTRAORDINARIO solo para saber si debe de salir o no
                            If DT_ParcialesOrdinarios.Rows(i)("clave_tipo_examen") = obj_tipo_examen Then
                                existen_calificaciones = True
                            End If
                        End If


                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error al buscar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return renglon
    End Function

    ''' <summary>
    ''' True only for a numeric grade from 5 up to, but not including, 6: "5.5" gives True, "6" and
    ''' "4.9" give False, and SD and NP give False. Other text throws to the caller.
    ''' </summary>
    Private Function Valida_Calificacion_ExtraOrdinario_Licenciatura(ByVal calificacion As String) As Boolean
        If calificacion.Trim.ToUpper = "SD" Then
            Return False
        ElseIf calificacion.Trim.ToUpper = "NP" Then
            Return False
        Else
            If CDbl(calificacion.Trim) >= 5 AndAlso CDbl(calificacion.Trim) < 6 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Flag-only kardex search for the regularization extraordinary partial: it writes nothing into
    ''' the row. An eligible ORDINARIO record or any EXTRAORDINARIO record shows the student, and a
    ''' record of the requested type sets existen_calificaciones.
    ''' </summary>
    Private Function Busca_Calificaciones_KardexClaveUnica(ByVal DT_Kardex As DataTable, ByVal clave_unica As String, _
                                                                ByVal renglon As DataRow, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, _
                                                                ByRef existen_calificaciones As Boolean, _
                                                                ByRef mostrar_alumno As Boolean, ByVal calificaciones As Double, ByVal contador_calif As Short, ByVal facultad As String, _
                                                                ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal obj_participantes As DataRow, ByVal lclave_materia_kardex As ArrayList, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataRow

        Try
            Dim mostrar_extraordinario_aprobado As Boolean = False

            If DT_Kardex IsNot Nothing AndAlso DT_Kardex.Rows.Count > 0 Then
                For i As Short = 0 To DT_Kardex.Rows.Count - 1
                    For i_2 As Short = 0 To lclave_materia_kardex.Count - 1
                        'Que coincidan los parametros del plan de estudios que estamos consultando contra el kardex
                        If obj_participantes("clave_unica") = DT_Kardex.Rows(i)("clave_unica") AndAlso obj_participantes("cve_plan_estudios") = DT_Kardex.Rows(i)("cve_plan_estudios") AndAlso obj_participantes("cve_carrera") = DT_Kardex.Rows(i)("cve_carrera") AndAlso obj_participantes("generacion") = DT_Kardex.Rows(i)("generacion") AndAlso lclave_materia_kardex(i_2) = DT_Kardex.Rows(i)("clave_materia") Then
                            Select Case DT_Kardex.Rows(i)("clave_tipo_examen") 'Para el kardex, solo se verifica si cuenta con calificacion
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO
                                    ' Eligibility comes from Valida_Calificacion_ExtraOrdinario,
                                    ' with the record's id_modalidad_sd.
                                    If Valida_Calificacion_ExtraOrdinario(DT_Kardex.Rows(i)("calificacion").ToString, contador_calif, num_examenes, contador_lit, calificaciones, DT_Kardex.Rows(i)("id_modalidad_sd"), clavePlanEstudios, claveCarrera) Then
                                        mostrar_extraordinario_aprobado = True
                                        mostrar_alumno = True
                                    End If
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                    End If
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO
                                    mostrar_alumno = True
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                    End If
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                    End If
                                Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.REGULARIZACION
                                    If obj_tipo_examen = DT_Kardex.Rows(i)("clave_tipo_examen") Then
                                        existen_calificaciones = True
                                    End If
                            End Select
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error al buscar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return renglon
    End Function


    ''' <summary>
    ''' Decides whether an ordinary grade qualifies for the extraordinary exam. Codes other than
    ''' "020" and "009" accept numbers above 4.9 and below 6, and NP only for "019"; "020" and "009"
    ''' also accept NP and classify SD through Comunes, asking for EXT. calificaciones arrives as a
    ''' String.
    ''' </summary>
    Private Function Valida_Calificacion_ExtraOrdinario(ByVal calificacion As String, ByVal contador_calif As Short, ByVal num_examenes As Short, ByVal contador_lit As Short, ByVal calificaciones As String, ByVal modalidad_sd As Short, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        Try
            If calificacion.Trim <> "" AndAlso calificacion.Trim.Length > 0 Then
                If facultad <> "020" AndAlso facultad <> "009" Then
                    If calificacion.Trim.ToUpper <> "NP" AndAlso calificacion.Trim.ToUpper <> "SD" Then
                        ' Example: "5.4" and "4.95" return True, "4.9" and "6" return False.
                        If CDbl(calificacion.Trim) > 4.9 AndAlso CDbl(calificacion.Trim) < 6 Then
                            Return True
                        End If
                    ElseIf calificacion.Trim.ToUpper = "NP" Then
                        If facultad = "019" Then
                            Return True
                        End If
                    End If
                Else
                    If calificacion.Trim.ToUpper = "SD" Then
                        ' Code "020" classifies only with all partials counted; "009" skips that
                        ' count but never accepts modalidad_sd 4.
                        If facultad <> "009" Then
                            If contador_calif = num_examenes Then

                                If OBJ_COMUNES_CALIF Is Nothing Then
                                    OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                    OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
                                End If

                                If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Derecho2(contador_lit, calificaciones, clavePlanEstudios) = ComunesCalif.Comunes.TIPO_EXAM.EXT Then
                                    Return True
                                End If
                            End If
                        Else

                            If OBJ_COMUNES_CALIF Is Nothing Then
                                OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
                            End If

                            If modalidad_sd <> 4 Then
                                If OBJ_COMUNES_CALIF.Valida_Tipo_Examen_Medicina(contador_lit, calificaciones) = ComunesCalif.Comunes.TIPO_EXAM.EXT Then
                                    Return True
                                End If
                            End If
                        End If
                    Else
                        If calificacion.Trim.ToUpper = "NP" Then
                            ' For "020" and "009" an NP always qualifies.
                            Return True
                        Else
                            If CDbl(calificacion.Trim) > 4.9 AndAlso CDbl(calificacion.Trim) < 6 Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Runs the Consulta_Capturas7 procedure for one group and returns all its result sets, which
    ''' the TABLAS enum indexes by position. Errors show a message and give Nothing, as does a
    ''' result with no tables.
    ''' </summary>
    Private Function Consulta_Capturas_BD(ByVal ciclo As String, ByVal periodo As String, ByVal grupo As String, ByVal clave_materia As String) As DataSet
        Dim adaptador As New SqlClient.SqlDataAdapter("Consulta_Capturas7", sqlconexion)
        Dim conj_datos As DataSet = Nothing
        adaptador.SelectCommand.CommandType = CommandType.StoredProcedure
        ' CommandTimeout is in seconds, so the query may run up to 5000 seconds.
        adaptador.SelectCommand.CommandTimeout = 5000

        ' Fixed sizes: the cycle key up to 9 characters, the period 2, the group 3.
        adaptador.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        adaptador.SelectCommand.Parameters.Item("@ciclo").Value = ciclo
        adaptador.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        adaptador.SelectCommand.Parameters.Item("@periodo").Value = periodo
        adaptador.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
        adaptador.SelectCommand.Parameters.Item("@clave_grupo").Value = grupo
        ' @clave_materia is Int, so the string key must be numeric. Otherwise execution fails, an
        ' error message is shown and Nothing is returned.
        adaptador.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
        adaptador.SelectCommand.Parameters.Item("@clave_materia").Value = clave_materia
        adaptador.SelectCommand.Parameters.Add("@examen_regu", SqlDbType.Int, 1)
        ' Always 0 in this query.
        adaptador.SelectCommand.Parameters.Item("@examen_regu").Value = 0
        adaptador.SelectCommand.Parameters.Add("@ordinario", SqlDbType.Int, 1)
        ' 1 for ordinary groups, 0 for regularization groups.
        adaptador.SelectCommand.Parameters.Item("@ordinario").Value = IIf(ordinario, 1, 0)


        Try
            sqlconexion.Open()
            conj_datos = New DataSet
            ' Fill adds one table per result set, in order, which is what the TABLAS positions
            ' rely on.
            adaptador.Fill(conj_datos)
            adaptador.Dispose()
            sqlconexion.Close()
            If conj_datos IsNot Nothing AndAlso conj_datos.Tables.Count > 0 Then
                Return conj_datos
            End If
        Catch ex As Exception
            MessageBox.Show("Error al consultar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If sqlconexion.State = ConnectionState.Open Then
            sqlconexion.Close()
        End If
        adaptador.Dispose()
        Return Nothing
    End Function

#End Region


    ''' <summary>
    ''' Returns a new table with the same columns and copies of the rows matching a DataTable.Select
    ''' filter; no match gives an empty table, not Nothing. An invalid filter expression throws to
    ''' the caller.
    ''' </summary>
    Public Function SelectDataTable(ByVal dt As DataTable, ByVal filter As String) As DataTable
        Dim dtResult As DataTable = dt.Clone()
        Dim drSelected As DataRow() = dt.Select(filter)
        For Each row As DataRow In drSelected
            ' ImportRow copies each row with its values, so the result is detached from dt.
            dtResult.ImportRow(row)
        Next
        Return dtResult
    End Function

#Region "Estructuras"

    ''' <summary>
    ''' Value type, so entries read from an ArrayList are copies; see ModificarLista.
    ''' requisito_pasado = 1 means the requisites are met and the subject is listed.
    ''' tiene_revalidacion = 1 means the subject has a revalidation, and 0 that it has none.
    ''' </summary>
    Public Structure MATPASANTIA
        Public clave_materia As String
        Public tiene_revalidacion As Short
        Public requisito_pasado As Short
        ''' <summary>
        ''' The pasantia code always starts both flags at 0.
        ''' </summary>
        Public Sub New(ByVal cve_materia As String, ByVal t_revalidacion As Short, ByVal r_pasado As Short)
            clave_materia = cve_materia
            tiene_revalidacion = t_revalidacion
            requisito_pasado = r_pasado
        End Sub
    End Structure

    Public Structure ALUMNOS_CAMBIO_SIN
        Public clave_unica As String
        Public nombre As String
        Friend Sub New(ByVal cve_unica As String, ByVal nom As String)
            clave_unica = cve_unica
            nombre = nom
        End Sub
    End Structure

#End Region

#Region "Enumeraciones"

    ''' <summary>
    ''' Positions of the result sets of Consulta_Capturas7; positions 9 and 10 have no name here,
    ''' and the exam-count table is read at 10 directly.
    ''' </summary>
    Public Enum TABLAS
        INSCRIP = 0
        PARCIAL_PUB = 1
        CALIF_NO_PUB = 2
        KARDEX = 3
        AREA = 4
        NO_CLASES = 5
        INSCRIP_REVA = 6
        FALTAS = 7
        NUM_EXAMENES = 8
        CAMB_SINOO = 11
        GPOSXRPE = 12
        INSCRIPXMATT = 13
        UNEXAMEN = 14
        PAGOCOMPLETO = 15
        ALUMNOSPAGO = 16
    End Enum

    Public Enum COLUMNAS
        FP1 = 3
        P1 = 4
        FP2 = 5
        P2 = 6
        FP3 = 7
        P3 = 8
        ORD = 9
        EXTR = 10
        TIT = 11
        REG = 12
    End Enum

    ''' <summary>
    ''' Distinct from ComunesCalif.Comunes.TIPO_EXAM, which the kardex checks compare with; only the
    ''' partial-average fallback uses this enum.
    ''' </summary>
    Public Enum TIPO_EXAM
        ORDINARIO = 1
        EXT = 2
        TIT = 3
        REG = 4
        DER = 5
    End Enum

    ''' <summary>
    ''' Positions of the result sets of Consulta_Datos_Pasantia2, in the order Fill adds them.
    ''' </summary>
    Public Enum PASANTIA
        MATERIAS_P = 0
        MATERIAST_NP = 1
        MATERIASOB_NP = 2
        DATFACULTAD = 3
        REQUISITOS = 4
        REVALIDACIONES = 5
        PLANANTERIOR = 6
        CREDMAT = 7
    End Enum

#End Region

End Class
