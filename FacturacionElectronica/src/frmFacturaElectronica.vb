' Lists sales documents that have an electronic-document record and lets the user resend them
' through ElectronicoXML.EXE. Load reads the catalog name and a batch size from the configuration,
' fills the state combo and calls Cargar_Enviados with an empty query so the grid gets its
' columns. The Cargar button reruns that query with the date, state, type and number filters. A
' resend updates the state in documentos_electronicos, for one row from its link column or for
' many checked rows in batches, and then either only shows the rows as Pendiente in the grid or
' runs the executable and waits for it to finish.
Imports System.Configuration

Public Class frmFacturaElectronica
    ''' <summary>
    ''' Form-wide connection opened at Load and reused by the state combo, the type lookup and the
    ''' bulk resend.
    ''' </summary>
    Dim con As Conexion
    Public ValCol As Boolean
    ''' <summary>
    ''' Background of the resend and detail columns so they stand out as clickable.
    ''' </summary>
    Public ColorFondoLink As Color = Color.LightGray
    ''' <summary>
    ''' Batch size from the Registros app setting: the bulk resend runs the executable once per this
    ''' many checked rows.
    ''' </summary>
    Dim registros As Integer

    Private Declare Auto Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal procHandle As IntPtr, ByVal min As Integer, ByVal max As Integer) As Boolean

    ''' <summary>
    ''' Passing -1 for both sizes asks Windows to trim the process working set; any error is
    ''' swallowed.
    ''' </summary>
    Public Sub LiberarRAM()
        Try
            Dim Proceso As Process = Process.GetCurrentProcess()

            SetProcessWorkingSetSize(Proceso.Handle, -1, -1)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub limpiar_Doc()
        Try
            Cbproceso.SelectedIndex = -1
            CboEstado.SelectedIndex = -1
        Catch ex As Exception
            E_Mensaje(ex.Message)
        End Try
    End Sub

    Private Sub frmFacturaElectronica_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Connection string pairs are split on ';' so the catalog entry can be found below.
        Dim Conex As String() = ConfigurationManager.ConnectionStrings("myConnectionString").ConnectionString.Split(";"c)
        registros = ConfigurationManager.AppSettings("Registros").ToString

        For i As Integer = 0 To Conex.Length - 1
            If Conex(i).ToUpper.Contains("CATALOG") Then
                ' Substring(16) drops a 16-character key such as "Initial Catalog=" and keeps the
                ' database name, which is later passed to the executable.
                MyBaseDatos = Conex(i).Substring(16)
            End If

        Next
        Conectar(con)
        con.Llenar_Combo(CboEstado, "id", "descripcion", "v_fac_estado", "id", "", True)
        ' With SoloGrid the query returns no rows, so the grid only gets its columns, and the "no
        ' results" message is not shown.
        Cargar_Enviados(True)
        Cbproceso.SelectedIndex = 0
        Personalizar_Enviados()
    End Sub

    Private Sub BtnCargar_Click(sender As Object, e As EventArgs) Handles BtnCargar.Click
        Try

            If Cbproceso.SelectedIndex = -1 Then
                Mensaje("Seleccione el proceso")
                Exit Sub
            End If
            ' Paired with NoReloj in Finally, so it is undone even when the load fails; errors
            ' here are swallowed.
            Reloj()
            Cargar_Enviados()

        Catch ex As Exception

        Finally
            NoReloj()
        End Try
    End Sub

    Private Sub Cargar_Enviados(Optional ByVal SoloGrid As Boolean = False)
        Dim cnx As Conexion = Nothing

        Try

            MySql = "select"
            ' "top 0" keeps the column layout while returning nothing.
            If SoloGrid Then S(" top 0 ")

            S(" IdElec = isnull(e.id, 0), Id = d.id, IdEstado = es.id, Estado = es.descripcion, ")
            S(" Tipo = d.tipo, Número = d.numero, Sw = d.sw,d.nit, Cliente = t.nombres,d.valor_total,d.fecha,e.numero_autorizacion,e.base_datos,d.bodega     ")
            S(" From xs_documentos d ")
            S(" Join xs_terceros t on t.nit = d.nit And t.id = d.id_cot_cliente ")
            S(" Join xs_bodegas b on b.bodega = d.bodega ")
            ' Inner join: only documents with an electronic record for that base_datos appear; the
            ' state comes from a left join, so Estado may be empty.
            S(" Join DB_DMS_FACTURACIONELECTRONICA.dbo.documentos_electronicos e on d.id = e.id_documentos And e.base_datos = 'dms_smd_pos' ")
            S(" Left Join v_fac_estado es on es.id = e.id_estado ")
            S(" Where d.anulado = 1 ")

            ' Dates go in as yyyyMMdd, a form SQL Server reads the same under any language
            ' setting.
            If DtpFechaInf.Checked Then S(" and convert(date,d.fecha) >='" & DtpFechaInf.Value.ToString("yyyyMMdd") & "'")
            If DtpFechaSup.Checked Then S(" and convert(date,d.fecha) <='" & DtpFechaSup.Value.ToString("yyyyMMdd") & "'")
            ' The state filter is skipped on the initial load and when the combo shows its
            ' "-Seleccione-" text; chkDiferente turns it into an exclusion.
            If Not SoloGrid And CboEstado.Text <> "-Seleccione-" Then
                If chkDiferente.Checked Then
                    S(" and isnull(e.id_estado,0) <> " & CboEstado.SelectedValue)
                Else
                    S(" and isnull(e.id_estado,0) = " & CboEstado.SelectedValue)
                End If
            End If

            If txtTipo.Text.Trim <> "" Then S(" and tipo = '" & txtTipo.Text.Trim.Replace("'", "''") & "'")
            ' The number filter applies only together with a type; non-numeric text makes CLng
            ' throw, which shows up through E_Mensaje.
            If txtTipo.Text.Trim <> "" And txtNumero.Text.Trim <> "" Then S(" and d.numero = " & CLng(txtNumero.Text))

            S(" order by e.id")
            Conectar(cnx)
            DgvEnviado.DataSource = cnx.Ejecutar(MySql).Tables(0)
            DgvEnviado.AlternatingRowsDefaultCellStyle.BackColor = Color.DarkGray
            DgvEnviado.Refresh()
            lblRegistros.Text = DgvEnviado.Rows.Count
            DgvEnviado.AutoResizeColumns()

            If DgvEnviado.Rows.Count = 0 Then
                If Not SoloGrid Then
                    Mensaje("No se encontraron resultados")
                End If
                Exit Sub
            End If

        Catch ex As Exception
            E_Mensaje(ex.Message)
        Finally
            Desconectar(cnx)
        End Try
    End Sub

    Private Sub Personalizar_Enviados()
        ColorColumnaGrid(DgvEnviado, "DgvEnviColReenvi", ColorFondoLink)
        ColorColumnaGrid(DgvEnviado, "DgvEnviColDet", ColorFondoLink)
    End Sub

    ''' <summary>
    ''' Columna may be a column name or index; any failure is rethrown to the caller.
    ''' </summary>
    Sub ColorColumnaGrid(ByVal Dgv As DataGridView, ByVal Columna As Object, ByVal Col As Color, Optional ByVal ColSel As Color = Nothing)
        Try
            Dgv.Columns.Item(Columna).DefaultCellStyle.BackColor = Col

            If Not IsNothing(ColSel) Then
                Dgv.Columns.Item(Columna).DefaultCellStyle.SelectionBackColor = ColSel
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub DgvEnviado_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvEnviado.CellClick
        Dim i As Integer
        Dim cnx As Conexion = Nothing
        Try
            If DgvEnviado.Columns(e.ColumnIndex).Name = "DgvEnvColSel" Then
                ' The toggle value is the negation of the value read with row index -1; a header
                ' click writes it to every row.
                ValCol = Not Convert.ToBoolean(Get_Campo_Grid(DgvEnviado, "DgvEnvColSel", -1))
                If e.RowIndex = -1 Then
                    For i = 0 To DgvEnviado.Rows.Count - 1
                        Set_Campo_Grid(DgvEnviado, "DgvEnvColSel", ValCol, i)
                    Next
                Else
                    Set_Campo_Grid(DgvEnviado, "DgvEnvColSel", ValCol, -1)
                End If
            End If

            ' Header clicks stop here, so resend and detail only act on data rows.
            If e.RowIndex = -1 Then Exit Sub

            If DgvEnviado.Columns(e.ColumnIndex).Name = "DgvEnviColReenvi" Then
                If Not Pregunte("¿Seguro de reenviar el documento seleccionado?") Then
                    Exit Sub
                End If

                ' Single resend sets id_estado to 0, while the bulk resend sets -1.
                MySql = "update DB_DMS_FACTURACIONELECTRONICA..documentos_electronicos set id_estado = 0 where id =" & DgvEnviado.CurrentRow.Cells("idElec").Value
                Conectar(cnx)
                cnx.Execute(MySql)

                ' With ChkPendiente the row is only relabelled; otherwise Shell runs the
                ' executable with the document id (not IdElec) and database, waiting with no
                ' timeout.
                If ChkPendiente.Checked Then
                    Set_Campo_Grid(DgvEnviado, "IdEstado", 0, -1)
                    Set_Campo_Grid(DgvEnviado, "Estado", "Pendiente", -1)
                Else
                    Reloj()
                    Shell(Path_APP & "ElectronicoXML.EXE " & DgvEnviado.CurrentRow.Cells("id").Value & ";DATABASE=" & MyBaseDatos, AppWinStyle.MinimizedFocus, True, -1)
                End If

                ' BurlyWood marks rows already resent in this session.
                DgvEnviado.CurrentRow.DefaultCellStyle.BackColor = Color.BurlyWood
                NoReloj()
            End If

            If DgvEnviado.Columns(e.ColumnIndex).Name = "DgvEnviColDet" Then
                Conectar(cnx)
                ' Detail history of the electronic record, newest entry first, shown through
                ' Hacer_Busqueda.
                MySql = "select dt.id,dt.fecha,dt.notas "

                S(" from DB_DMS_FACTURACIONELECTRONICA..documentos_electronicos_det dt")
                S(" where id_documentos_electronicos = " & Get_Campo_Grid(DgvEnviado, "IdElec", -1))
                S(" order by dt.id desc")

                Hacer_Busqueda(MySql, Nothing, "", True)
            End If
        Catch ex As Exception
            NoReloj()
            E_Mensaje(ex.Message)
        Finally
            Desconectar(cnx)
        End Try

    End Sub

    ''' <summary>
    ''' Switches between the per-row resend link and the checkbox column with the bulk button.
    ''' </summary>
    Private Sub ChkReeVarios_CheckedChanged(sender As Object, e As EventArgs) Handles ChkReeVarios.CheckedChanged
        BtnReenviar.Visible = ChkReeVarios.Checked
        DgvEnvColSel.Visible = ChkReeVarios.Checked
        DgvEnviColReenvi.Visible = Not ChkReeVarios.Checked
    End Sub

    Private Sub BtnReenviar_Click(sender As Object, e As EventArgs) Handles BtnReenviar.Click
        Dim i As Integer
        Dim mens As String = String.Empty
        Dim conta As Integer = 0
        Dim envio As Boolean = False
        Dim fecha_cufe As String = ""
        Try

            If Not Pregunte("¿Seguro de reenviar los documentos seleccionados?") Then Exit Sub
            Reloj()
            For i = 0 To DgvEnviado.Rows.Count - 1
                ' Worked case with registros = 3 and five checked rows: the third triggers a batch
                ' run and resets conta and envio, and rows four and five leave envio set for the
                ' final run after the loop.
                If Get_Campo_Grid(DgvEnviado, "DgvEnvColSel", i) Then
                    conta += 1
                    envio = True
                    MySql = "update DB_DMS_FACTURACIONELECTRONICA..documentos_electronicos set id_estado = -1 where id =" &
                    Get_Campo_Grid(DgvEnviado, "idElec", i)
                    ' Reuses the form-level connection for each checked row.
                    Conectar(con)
                    con.Execute(MySql)

                    ' The grid shows IdEstado 0 and Pendiente here even though the database row
                    ' was set to -1.
                    If ChkPendiente.Checked Then
                        Set_Campo_Grid(DgvEnviado, "IdEstado", 0, i)
                        Set_Campo_Grid(DgvEnviado, "Estado", "Pendiente", i)
                    End If

                    DgvEnviado.Rows(i).DefaultCellStyle.BackColor = Color.BurlyWood
                    DgvEnviado.Refresh()

                    If conta = registros And Not ChkPendiente.Checked Then
                        conta = 0
                        envio = False
                        Shell(Path_APP & "ElectronicoXML.EXE " & "-1" & ";DATABASE=" & MyBaseDatos, AppWinStyle.MinimizedFocus, True, -1)
                    End If

                End If
            Next

            ' This runs whenever a selected row has not yet been sent by a batch, unless Pendiente
            ' only marks them.
            If envio And Not ChkPendiente.Checked Then Shell(Path_APP & "ElectronicoXML.EXE " & "-1" & ";DATABASE=" & MyBaseDatos, AppWinStyle.MinimizedFocus, True, -1)

            NoReloj()
            Mensaje("Proceso terminado")
        Catch ex As Exception
            NoReloj()
            E_Mensaje(ex.Message)
        End Try
    End Sub

    Private Sub txtTipo_TextChanged(sender As Object, e As EventArgs) Handles txtTipo.TextChanged

    End Sub

    ''' <summary>
    ''' The type is checked on leaving the box; an unknown type is cleared and focus returns so the
    ''' filter never holds it.
    ''' </summary>
    Private Sub txtTipo_Leave(sender As Object, e As EventArgs) Handles txtTipo.Leave
        If txtTipo.Text.Trim = "" Then Exit Sub
        MySql = "Select descripcion from xs_tipo_transaccion where tipo = '" & txtTipo.Text.Replace("'", "''") & "' "
        lblTipo.Text = con.Get_Dato_DB(MySql)
        If lblTipo.Text.Trim = "" Then
            Mensaje("Tipo no valido")
            txtTipo.Text = ""
            txtTipo.Focus()
        End If
    End Sub

    Private Sub DgvEnviado_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvEnviado.CellContentClick

    End Sub
End Class
