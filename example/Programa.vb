''' <summary>
''' Example host of GruposCalif: gives FormCalif the parameters of its command line, shows the form,
''' runs the load asked for, prints the rows it returns and runs the form until its window is closed.
''' Ejemplo.exe grupo|alumno|pasantia ciclo periodo grupo materia rpe tipo_examen ordinario facultad
'''             plan carrera generacion grado impresion [clave_unica]
''' </summary>
Module Programa

    Sub Main(ByVal args As String())
        Dim forma As New GruposCalif.FormCalif(args(1), args(2), args(3), args(4), args(5), CShort(args(6)), CBool(args(7)), args(8),
                                               args(9), args(10), CShort(args(11)), args(12), CBool(args(13)))
        Dim dt As DataTable
        forma.Show()
        Select Case args(0)
            Case "alumno"
                dt = forma.Cargar_dll(CInt(args(14)))
            Case "pasantia"
                dt = forma.Cargar_dll(args(14))
            Case Else
                dt = forma.Cargar_dll()
        End Select

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Console.WriteLine("Nothing came back.")
        Else
            For Each renglon As DataRow In dt.Rows
                Console.WriteLine(String.Join(" | ", renglon.ItemArray))
            Next
        End If
        Application.Run(forma)
    End Sub

End Module
