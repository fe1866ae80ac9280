<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The window's jobs through the real form, the SQL Server stand-in and the databases, on
''' documents that each test copies from the example ones (tests/datos.sql).
''' </summary>
Public Class VentanaTests

    ''' <summary>
    ''' Ventana's constructor shows the form and pumps DoEvents once, so the form's load work has
    ''' already filled the state combo and built the grid's columns before these asserts read them.
    ''' </summary>
    <Fact>
    Public Sub Abre_con_los_estados_y_la_grilla_vacia_con_sus_columnas()
        Using V As New Ventana
            ' Row order matters: index 0 must be the "-Seleccione-" placeholder, which a later
            ' test selects with SelectedIndex = 0 to drop the state filter.
            Dim Estados = CType(V.Control(Of ComboBox)("CboEstado").DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("descripcion").ToString).ToList()
            Assert.Equal("-Seleccione-", Estados(0))
            Assert.Contains("Pendiente", Estados)
            Assert.Contains("Aceptado", Estados)
            Assert.Equal(0, V.Grid.Rows.Count)
            Assert.True(V.Grid.Columns.Contains("IdElec") And V.Grid.Columns.Contains("Número") And V.Grid.Columns.Contains("numero_autorizacion"))
            Assert.Equal(V.Form.ColorFondoLink, V.Grid.Columns("DgvEnviColReenvi").DefaultCellStyle.BackColor)
            Assert.Equal(V.Form.ColorFondoLink, V.Grid.Columns("DgvEnviColDet").DefaultCellStyle.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub Cargar_filtra_por_fechas_estado_tipo_y_numero()
        ' Worked setup: 201 (model 2, state 0, 10 March), 202 (model 2, state 2, 20 March) and 203
        ' (model 1, state 0, 12 March). The window of 9 to 15 March keeps 201 and 203 and leaves
        ' out 202.
        Ventana.Documento(201, 2, 0, "2022-03-10")
        Ventana.Documento(202, 2, 2, "2022-03-20")
        Ventana.Documento(203, 1, 0, "2022-03-12")
        Using V As New Ventana
            V.Fechas(New Date(2022, 3, 9), New Date(2022, 3, 15))
            V.Cargar()
            ' The grid's row order is not part of the rule, so the ids are sorted before
            ' comparing.
            Assert.Equal({201, 203}, V.Ids().OrderBy(Function(i) i))

            ' Moving the upper bound to 31 March brings 202 into range. State 2 then keeps only
            ' 202, and chkDiferente turns the filter into "any state but 2", giving 201 and 203.
            V.Control(Of DateTimePicker)("DtpFechaSup").Value = New Date(2022, 3, 31)
            V.Control(Of ComboBox)("CboEstado").SelectedValue = 2
            V.Cargar()
            Assert.Equal({202}, V.Ids())
            V.Control(Of CheckBox)("chkDiferente").Checked = True
            V.Cargar()
            Assert.Equal({201, 203}, V.Ids().OrderBy(Function(i) i))

            ' With the placeholder chosen there is no state filter, so chkDiferente, still
            ' checked, excludes nothing. "NC" keeps the two model 2 documents, 201 and 202, so
            ' model 2 shows up as type NC here.
            V.Control(Of ComboBox)("CboEstado").SelectedIndex = 0
            V.Control(Of TextBox)("txtTipo").Text = "NC"
            V.Cargar()
            Assert.Equal({201, 202}, V.Ids().OrderBy(Function(i) i))
            V.Control(Of TextBox)("txtNumero").Text = "202"
            V.Cargar()
            Assert.Equal({202}, V.Ids())
            ' An empty Mensajes shows that none of the five loads raised a message box.
            Assert.Empty(V.Mensajes)
        End Using
    End Sub

    <Fact>
    Public Sub Cargar_avisa_sin_proceso_y_sin_resultados()
        Using V As New Ventana
            ' Index -1 leaves no process chosen. The first load stops with "Seleccione el
            ' proceso", and the second, with a number no document has, reports no results; the
            ' messages come in that order.
            V.Control(Of ComboBox)("Cbproceso").SelectedIndex = -1
            V.Cargar()
            V.Control(Of ComboBox)("Cbproceso").SelectedIndex = 0
            V.Control(Of TextBox)("txtTipo").Text = "NC"
            V.Control(Of TextBox)("txtNumero").Text = "987654"
            V.Cargar()
            Assert.Equal({"Seleccione el proceso", "No se encontraron resultados"}, V.Mensajes)
            Assert.Equal(0, V.Grid.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Tipo_conocido_muestra_su_descripcion_y_uno_desconocido_se_borra()
        Using V As New Ventana
            Dim Tipo = V.Control(Of TextBox)("txtTipo")
            Tipo.Text = "NC"
            ' Setting Text does not fire Leave on an unfocused box, so the private handler is
            ' invoked directly.
            V.Manejador("txtTipo_Leave", EventArgs.Empty)
            Assert.Equal("Nota credito", V.Control(Of Label)("lblTipo").Text)
            Tipo.Text = "ZZ"
            V.Manejador("txtTipo_Leave", EventArgs.Empty)
            Assert.Equal({"Tipo no valido"}, V.Mensajes)
            Assert.Equal("", Tipo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Reenviar_con_pendiente_solo_marca_y_sin_pendiente_corre_el_generador()
        ' Both documents start in state 6. With ChkPendiente checked, a resend only writes state 0
        ' ("Pendiente") to the base and the row. Without it the generator runs, leaving state 1
        ' and a BurlyWood row.
        Ventana.Documento(211, 2, 6)
        Ventana.Documento(212, 2, 6)
        Using V As New Ventana
            V.Control(Of TextBox)("txtTipo").Text = "NC"
            V.Cargar()
            V.Control(Of CheckBox)("ChkPendiente").Checked = True
            V.Clic("DgvEnviColReenvi", V.Fila(211))
            Assert.Equal(0, Ventana.EstadoEnBase(211))
            Assert.Equal("Pendiente", V.Fila(211).Cells("Estado").Value)

            V.Control(Of CheckBox)("ChkPendiente").Checked = False
            V.Clic("DgvEnviColReenvi", V.Fila(212))
            Assert.Equal(1, Ventana.EstadoEnBase(212))
            Assert.Equal(Color.BurlyWood, V.Fila(212).DefaultCellStyle.BackColor)

            ' Answering No to the confirmation leaves 211 at state 0, as if nothing had been
            ' clicked.
            V.Respuesta = DialogResult.No
            V.Clic("DgvEnviColReenvi", V.Fila(211))
            Assert.Equal(0, Ventana.EstadoEnBase(211))

            ' Without the generator the window says so and takes the wait cursor off.
            Dim Generador As String = "C:\weltatro_files\bin14\ElectronicoXML.EXE"
            IO.File.Move(Generador, Generador & ".aparte")
            ' Finally puts the generator back even if the click throws, so later tests still find
            ' it.
            Try
                V.Respuesta = DialogResult.Yes
                V.Clic("DgvEnviColReenvi", V.Fila(211))
            Finally
                IO.File.Move(Generador & ".aparte", Generador)
            End Try
            Assert.StartsWith("Se presentó el siguiente error: ", V.Mensajes.Last)
            Assert.Equal(Cursors.Default, Cursor.Current)
        End Using
    End Sub

    <Fact>
    Public Sub Reenviar_multiples_selecciona_y_envia_los_marcados()
        Ventana.Documento(221, 2, 6, "2021-07-01")
        Ventana.Documento(222, 2, 6, "2021-07-01")
        Ventana.Documento(223, 2, 6, "2021-07-01")
        Using V As New Ventana
            V.Fechas(New Date(2021, 7, 1), New Date(2021, 7, 1))
            V.Cargar()
            V.Control(Of CheckBox)("ChkReeVarios").Checked = True
            Assert.True(V.Control(Of Button)("BtnReenviar").Visible)
            Assert.True(V.Grid.Columns("DgvEnvColSel").Visible)
            Assert.False(V.Grid.Columns("DgvEnviColReenvi").Visible)

            ' With no row given, Clic passes row index -1, a header click, which marks every row.
            ' Clicking 223's own cell then unmarks just that one.
            V.Clic("DgvEnvColSel")
            Assert.All(V.Grid.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.True(CBool(r.Cells("DgvEnvColSel").Value)))
            V.Clic("DgvEnvColSel", V.Fila(223))
            Assert.False(CBool(V.Fila(223).Cells("DgvEnvColSel").Value))

            ' Pendiente only marks them; the generator doesn't run.
            V.Control(Of CheckBox)("ChkPendiente").Checked = True
            V.Control(Of Button)("BtnReenviar").PerformClick()
            ' In multiple mode Pendiente leaves the two marked documents at -1, not 0, and the
            ' unmarked 223 keeps 6.
            Assert.Equal({-1, -1, 6}, {Ventana.EstadoEnBase(221), Ventana.EstadoEnBase(222), Ventana.EstadoEnBase(223)})

            V.Control(Of CheckBox)("ChkPendiente").Checked = False
            V.Control(Of Button)("BtnReenviar").PerformClick()
            ' Skip(2) passes over the two message boxes shown earlier in this test, so only this
            ' run's confirmation and completion notice are compared.
            Assert.Equal({"¿Seguro de reenviar los documentos seleccionados?", "Proceso terminado"}, V.Mensajes.Skip(2))
            Assert.Equal({1, 1, 6}, {Ventana.EstadoEnBase(221), Ventana.EstadoEnBase(222), Ventana.EstadoEnBase(223)})
        End Using
    End Sub

    <Fact>
    Public Sub Detalle_muestra_el_registro_del_documento_del_mas_nuevo_al_mas_viejo()
        Ventana.Documento(231, 2, 6)
        ' The notes go in oldest first, so the expected newest-first order proves the detail view
        ' sorts them.
        Ventana.Proc("prueba_nota", "id", 231, "notas", "primera")
        Ventana.Proc("prueba_nota", "id", 231, "notas", "segunda")
        Using V As New Ventana
            V.Control(Of TextBox)("txtTipo").Text = "NC"
            V.Control(Of TextBox)("txtNumero").Text = "231"
            V.Cargar()
            V.Clic("DgvEnviColDet", V.Fila(231))
            ' Detalle is the table the timer took from the fBusquedas dialog just before closing
            ' it.
            Assert.Equal({"segunda", "primera"}, V.Detalle.Rows.Cast(Of DataRow).Select(Function(r) r("notas").ToString))
        End Using
    End Sub
End Class
