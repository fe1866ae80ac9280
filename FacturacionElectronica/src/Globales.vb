Imports System.Net
Imports System.Net.Sockets
Imports System.Configuration
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.IO

''' <summary>
''' Module-wide state shared by every form. The fields below hold connection settings, the SQL text
''' being built, search results and loop counters, so a change made by any caller is seen by all the
''' others.
''' </summary>
Module Globales

    ''' <summary>
    ''' procedimiento, parametros, ProcedimientoActual and Columnas are plain shared slots; HacerDt
    ''' overwrites parametros with the column names it splits.
    ''' </summary>
    Public procedimiento As String, parametros As Object, ProcedimientoActual As String, Columnas As Object
    Public dtPagos As DataTable
    ''' <summary>
    ''' MySql is the SQL text that S appends to, and Autocomplete and Autocomplete_LostFocus
    ''' overwrite it. Advertencia accumulates the list that Ad builds and must be reset to an empty
    ''' string before a new list starts.
    ''' </summary>
    Public MySql, Advertencia, NombreBuscar, NitBuscar, BusIteCodigoBuscar, MyBaseDatos As String
    Public HaySpConsecutivos, ImprimirDirecto, facturacionElectronica As Boolean
    Public BusIteEsCantides As Boolean
    Public I, J, K, L, M, N As Integer
    Public placa, tecnico As String
    Public NomEquipo, CodUsuario, NombreUsuario, TituloAplicacion As String
    Public FechaHoy As Date
    Public NitEmpresa As String
    ''' <summary>
    ''' These three are read from the clock once, when the module's fields are initialized, and are
    ''' never refreshed, so a session that runs past midnight keeps the day it started on.
    ''' </summary>
    Public AñoActual As Integer = Date.Now.Year
    Public MesActual As Integer = Date.Now.Month
    Public DiaActual As Integer = Date.Now.Day
    Public BusIteResultados, BusPedResultados As Object
    ''' <summary>
    ''' Read once from the MyConexion entry of appSettings; it is Nothing when the entry is absent.
    ''' </summary>
    Public CadenaConexion As String = ConfigurationManager.AppSettings("MyConexion")
    ''' <summary>
    ''' Both tables are created when the module initializes, so they are never Nothing even before
    ''' anything fills them.
    ''' </summary>
    Public DtTercerosAutocomplete As New DataTable
    Public dtProgramas As New DataTable
    ''' <summary>
    ''' Base folder with a trailing backslash, so relative parts such as the reportesPDF folder used
    ''' by Enviar_Correo_documento can be appended directly.
    ''' </summary>
    Public Path_APP As String = "C:\weltatro_files\bin14\"

#Region "Mensajes para el sistema"

#Region "Errores"

    ''' <summary>
    ''' Throws a plain Exception carrying Texto, letting validation code jump straight to the
    ''' caller's Catch block with that message.
    ''' </summary>
    Public Sub GenerarExcepxion(Optional Texto As String = "")
        Dim ex As New Exception(Texto)
        Throw ex
    End Sub

#End Region


#Region "Mensajes al usuario"

    ''' <summary>
    ''' Visual Basic picks this one-argument overload for a call like Mensaje(text), because it
    ''' needs no optional arguments; it shows an information box titled with TituloAplicacion.
    ''' </summary>
    Public Sub Mensaje(Texto As String)
        Try
            MsgBox(Texto, MsgBoxStyle.Information, TituloAplicacion)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Prefixes the text with a fixed error lead-in and shows it with the critical icon.
    ''' </summary>
    Public Sub E_Mensaje(Texto As String)
        Try
            MsgBox("Se presentó el siguiente error: " & Texto, MsgBoxStyle.Critical, TituloAplicacion)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the user presses Yes; pressing No gives False.
    ''' </summary>
    Public Function Pregunte(Texto As String) As Boolean
        Try
            Dim Resp As MsgBoxResult

            Resp = MsgBox(Texto, MsgBoxStyle.YesNo, TituloAplicacion)
            Return Resp = MsgBoxResult.Yes

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#End Region


#Region "Cajas de texto"


    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so Cancel, an empty answer and an all-blank
    ''' answer all come back as "".
    ''' </summary>
    Public Function Pida_Texto(Texto As String) As String
        Try
            Return Trim(InputBox(Texto, TituloAplicacion))

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Adiciona un elemento a la cadena MySql
    ''' </summary>
    Public Sub S(Texto As String)
        ' Appends with no separator, so callers supply their own spaces and must clear MySql
        ' before starting a new statement.
        Try
            MySql = MySql & Texto

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


#Region "Grid"


    ''' <summary>
    ''' With Fila = -1 the current row is used, which fails when the grid has no current row. A
    ''' Columna that IsNumeric accepts, including a string such as "2", is taken as an index;
    ''' anything else is taken as a column name.
    ''' </summary>
    Public Function Get_Campo_Grid(Dgv As DataGridView, Columna As Object, Optional Fila As Integer = -1) As Object
        Try
            If Fila = -1 Then Fila = Dgv.CurrentRow.Index

            If IsNumeric(Columna) Then
                Return Dgv.Rows(Fila).Cells(Convert.ToInt32(Columna)).Value
            Else
                Return Dgv.Rows(Fila).Cells(Columna).Value
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Tomado por el nombre o indice de la columna
    ''' </summary>
    Public Sub Set_Campo_Grid(Dgv As DataGridView, Columna As Object, Contenido As String, Optional Fila As Integer = -1)
        ' Follows the same row and column rules as Get_Campo_Grid; the value stored is always the
        ' String Contenido.
        Try
            If Fila = -1 Then Fila = Dgv.CurrentRow.Index

            If IsNumeric(Columna) Then
                Dgv.Rows(Fila).Cells(Convert.ToInt32(Columna)).Value = Contenido
            Else
                Dgv.Rows(Fila).Cells(Columna).Value = Contenido
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Builds a sortable yyyymmdd string. The date text is parsed under the current culture and
    ''' month and day are zero-padded, so month 3 becomes "03" and a four-digit year gives eight
    ''' digits.
    ''' </summary>
    Public Function Get_Fecha_Real(Fecha As String) As String
        Try
            Return DatePart("yyyy", Fecha) & Format(DatePart("m", Fecha), "00") & Format(DatePart("d", Fecha), "00")

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "Datatable"

    ''' <summary>
    ''' Fila defaults to the first row, and an out-of-range row or an unknown column throws. A
    ''' numeric Columna is an index; otherwise the value's text is used as the column name.
    ''' </summary>
    Public Function Get_Campo_Dt(Dt As DataTable, Columna As Object, Optional Fila As Long = 0) As Object
        Try

            If IsNumeric(Columna) Then
                Return Dt.Rows(Fila).Item(Convert.ToInt32(Columna))
            Else
                Return Dt.Rows(Fila).Item(Columna.ToString)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Contenido is stored through the column's type, so a Decimal column needs text that converts
    ''' to a number.
    ''' </summary>
    Public Sub Set_Campo_Dt(Dt As DataTable, Columna As Object, Contenido As String, Optional Fila As Long = 0)
        Try
            If IsNumeric(Columna) Then
                Dt.Rows(Fila).Item(Convert.ToInt32(Columna)) = Contenido
            Else
                Dt.Rows(Fila).Item(Columna.ToString) = Contenido
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region


#Region "Motóritas: las tablas de procedimiento"


    ''' <summary>
    ''' Shows the wait cursor until NoReloj runs or Windows Forms resets Cursor.Current when the
    ''' message loop next handles a mouse message.
    ''' </summary>
    Public Sub Reloj()
        Try
            Cursor.Current = Cursors.WaitCursor


        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Public Sub NoReloj()
        Try

            'Que muestre la flechita
            Cursor.Current = Cursors.Default


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Hace que a medida que se va escribiendo muestre una opción para ser seleccionada.
    ''' </summary>
    Public Sub Hacer_TextBox_Autocomplete(Txt As TextBox, Dt As DataTable, Campo As String)
        ' Every value of column Campo becomes a suggestion, and Convert.ToString turns DBNull into
        ' an empty string. The list is a snapshot, so later changes to Dt show up only after this
        ' is called again.
        Dim Fuente As AutoCompleteStringCollection
        Dim Dr As DataRow

        Try
            Fuente = New AutoCompleteStringCollection
            For Each Dr In Dt.Rows
                Fuente.Add(Convert.ToString(Dr(Campo)))
            Next

            ' Suggest mode shows a drop-down of matches without filling the box, and CustomSource
            ' makes the control use Fuente rather than a system list.
            Txt.AutoCompleteCustomSource = Fuente
            Txt.AutoCompleteMode = AutoCompleteMode.Suggest
            Txt.AutoCompleteSource = AutoCompleteSource.CustomSource

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Does the same as Hacer_TextBox_Autocomplete for a ComboBox; the suggestions come only from
    ''' Dt, not from the combo's Items.
    ''' </summary>
    Public Sub Hacer_combo_Autocomplete(combo As ComboBox, Dt As DataTable, Campo As String)
        Dim Fuente As AutoCompleteStringCollection
        Dim Dr As DataRow

        Try
            Fuente = New AutoCompleteStringCollection
            For Each Dr In Dt.Rows
                Fuente.Add(Convert.ToString(Dr(Campo)))
            Next

            combo.AutoCompleteCustomSource = Fuente
            combo.AutoCompleteMode = AutoCompleteMode.Suggest
            combo.AutoCompleteSource = AutoCompleteSource.CustomSource

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Enlaza un grid con un datatable.
    ''' </summary>
    Public Function Hacer_Grid(Dgv As DataGridView, Columnas As Object) As DataTable
        ' The returned table is the grid's data source, so rows added to it appear in Dgv; the
        ' first New DataTable is discarded by the next line.
        Dim Dt As DataTable

        Try
            Dt = New DataTable
            Dt = Hacer_Dt(Columnas)
            Dgv.DataSource = Dt
            Return Dt

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Crea un datatable a partir de un array de columnas.
    ''' El array, por ejemplo: "SC_Código", "SC_Paquete"
    ''' </summary>
    Public Function Hacer_Dt(Columnas As Object) As DataTable
        ' Each entry carries a two-character prefix. If the first character is "S" the column is
        ' String, otherwise Decimal, and the name starts at the third character: "S_Nombre" gives
        ' a String column Nombre and "N_Total" a Decimal column Total.
        Dim Dt As DataTable

        Try
            Dt = New DataTable
            For I = 0 To UBound(Columnas)
                If Left(Columnas(I), 1) = "S" Then
                    Dt.Columns.Add(Mid(Columnas(I), 3), Type.GetType("System.String"))
                Else
                    Dt.Columns.Add(Mid(Columnas(I), 3), Type.GetType("System.Decimal"))
                End If
            Next

            Return Dt

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Asigna los títulos del grid.
    ''' </summary>
    Public Function Titulos_grid(Columnas As Object) As DataTable
        ' Unlike Hacer_Dt, names are used unchanged and every column gets the default String type.
        Dim Dt As DataTable

        Try
            Dt = New DataTable
            For I = 0 To UBound(Columnas)
                Dt.Columns.Add(Columnas(I))
            Next

            Return Dt

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Hace que se puedan escribir sólo números en la caja de texto
    ''' </summary>
    ''' <param name="Tecla">la tecla presionada por el usuario</param>
    ''' <param name="NumeroEntero">Si es true permite escribir solo enteros</param>
    ''' <returns>Vacío si la tecla no es un número</returns>
    Public Function Hacer_Numero(Tecla As String, Optional NumeroEntero As Boolean = False) As String

        ' Intended for a KeyPress handler. Digits, backspace (8) and Enter (13) always pass; comma
        ' (44) and period (46) pass unless NumeroEntero is True; any other key returns "", which
        ' the caller uses to drop it. Tecla must not be empty, because Asc is evaluated in every
        ' test.
        If NumeroEntero Then
            If Not IsNumeric(Tecla) And Asc(Tecla) <> 8 And Asc(Tecla) <> 13 Then Return ""
        Else
            If Not IsNumeric(Tecla) And Asc(Tecla) <> 8 And Asc(Tecla) <> 13 And Asc(Tecla) <> 44 And Asc(Tecla) <> 46 Then Return ""

        End If

        Return Tecla
    End Function


    ''' <summary>
    ''' Borra una fila de la tabla de acuerdo a un valor.
    ''' </summary>
    Public Sub Borrar_Fila_Dt(Dt As DataTable, Campo As Object, Valor As String)
        ' Deletes only the first row whose value matches, then stops. Stopping matters because a
        ' deleted row cannot be read and an added row is removed outright, which shifts the
        ' indexes.
        Try
            For Fila As Long = 0 To Dt.Rows.Count - 1
                If Get_Campo_Dt(Dt, Campo, Fila) = Valor Then Dt.Rows(Fila).Delete() : Exit For
            Next

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region


#Region "Conexión"

    ''' <summary>
    ''' ObjCon is ByRef, so the caller's variable receives the new Conexion.
    ''' </summary>
    Public Sub Conectar(ByRef ObjCon As Conexion)
        Try
            ObjCon = New Conexion

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Closes the connection and clears the caller's variable. A Nothing reference is ignored, so
    ''' this can be called in a Finally even after a failed Conectar.
    ''' </summary>
    Public Sub Desconectar(ByRef ObjCon As Conexion)
        Try
            If Not IsNothing(ObjCon) Then
                ObjCon.Close()
                ObjCon = Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


#Region "Transacción"


    ''' <summary>
    ''' Each transaction helper does nothing when ObjCon is Nothing and otherwise forwards to the
    ''' matching Conexion method.
    ''' </summary>
    Public Sub Devolver_Transaccion(ByRef ObjCon As Conexion)
        Try
            If Not IsNothing(ObjCon) Then ObjCon.DevolerTransaccion()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Abrir_Transaccion(ByRef ObjCon As Conexion)
        Try
            If Not IsNothing(ObjCon) Then ObjCon.AbrirTransaccion()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Cerrar_Transaccion(ByRef ObjCon As Conexion)
        Try
            If Not IsNothing(ObjCon) Then ObjCon.CerrarTransaccion()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region


#Region "Tablas"

    ''' <summary>
    ''' No return type is declared, so the Boolean comes back boxed as Object.
    ''' </summary>
    Public Function Hay_Filas_Dt(Dt As DataTable)
        Try
            Return Dt.Rows.Count > 0

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function Hay_Tablas_Ds(Ds As DataSet)
        Try
            Return Ds.Tables.Count > 0

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Campo is late-bound, so any control with a Text property works. The text is first normalized
    ''' by Get_Numero and then reformatted as currency: "-1234.5" becomes 1234.5 and then the
    ''' culture's currency text. Only a TextBox gets its text selected.
    ''' </summary>
    Public Sub Set_Moneda_Campo(ByVal Campo As Object, Optional AceptaNegativos As Boolean = False, Optional SoloEntero As Boolean = False)
        Try
            Campo.Text = Get_Numero(Campo.Text, AceptaNegativos, SoloEntero)
            Campo.Text = Get_NumeroAMoneda(Campo.Text)

            If TypeOf Campo Is TextBox Then
                Campo.SelectAll()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Leaves a plain number without a currency symbol and selects it, so the next keystroke
    ''' replaces it.
    ''' </summary>
    Public Sub Set_Numero_Campo(Campo As TextBox, Optional AceptaNegativo As Boolean = False, Optional SoloEntero As Boolean = False)
        Try
            Campo.Text = Get_Numero(Campo.Text, AceptaNegativo, SoloEntero)
            Campo.SelectAll()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function Get_Numero(Valor As Object, Optional AceptaNegativo As Boolean = False, Optional SoloEntero As Boolean = False) As Double
        Try

            If Valor.ToString = "" Then Valor = 0
            If AceptaNegativo = True Then
                Valor = Convert.ToDouble(FormatNumber(Valor))
            Else
                Valor = Math.Abs(Convert.ToDouble(FormatNumber(Valor)))
            End If

            If SoloEntero Then
                Valor = Fix(Valor)
            End If

            Return Valor

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the value through Get_Numero first, so the currency text keeps at most the two decimals
    ''' kept there and no sign unless AceptaNegativos is True.
    ''' </summary>
    Public Function Get_NumeroAMoneda(Valor As Object, Optional AceptaNegativos As Boolean = False, Optional SoloEntero As Boolean = False) As Object
        Try
            Valor = Get_Numero(Valor, AceptaNegativos, SoloEntero)
            Return FormatCurrency(Valor)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Shows zero in the current culture's currency format.
    ''' </summary>
    Public Sub Set_Cero_Campo(Txt As Object)
        Try
            Txt.Text = FormatCurrency(0)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns the index of the first row whose Campo value equals ValorClave, or -1 when no row
    ''' does or the table is empty.
    ''' </summary>
    Public Function Get_Fila_Dt(Dt As DataTable, ValorClave As String, Campo As String) As Integer
        Try
            For I = 0 To Dt.Rows.Count - 1
                If Get_Campo_Dt(Dt, Campo, I) = ValorClave Then
                    Return I
                End If
            Next

            Return -1

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Rows.Count includes the new-row placeholder when the grid allows adding rows, so such an
    ''' empty grid still reports one row.
    ''' </summary>
    Public Function Hay_Filas_Grid(Grid As DataGridView) As Boolean
        Try
            Return Grid.Rows.Count > 0

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region


#Region "Objetos"


    ''' <summary>
    ''' Objeto is passed by value, so only the local reference is cleared; the caller's variable
    ''' still refers to the closed object.
    ''' </summary>
    Public Sub Cerrar_Objeto(Objeto As Object)
        Try
            If Not IsNothing(Objeto) Then
                Objeto.Close()
                Objeto = Nothing
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region


#Region "Llenar advertencia"

    ''' <summary>
    ''' The first call adds a heading. Ad("x") followed by Ad("y") leaves the heading, a blank line,
    ''' "* x", a blank line, "* y" and a blank line, all separated by CRLF.
    ''' </summary>
    Public Sub Ad(Texto As String)
        Try
            If Advertencia = "" Then
                Advertencia = "Atención: " & vbCrLf & vbCrLf & "* " & Texto & vbCrLf & vbCrLf
            Else
                Advertencia = Advertencia & "* " & Texto & vbCrLf & vbCrLf
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills the cell only when it is empty. Fila = -1 means the grid's last row, which is the
    ''' new-row placeholder when the grid allows adding rows.
    ''' </summary>
    Public Sub Llenar_Columna_Link(Grid As DataGridView, Nombre As String, Contenido As String, Optional Fila As Long = -1)
        Try
            If Fila = -1 Then Fila = Grid.Rows.Count - 1
            If Get_Campo_Grid(Grid, Nombre, Fila) = "" Then Set_Campo_Grid(Grid, Nombre, Contenido, Fila)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Compares the text forms, so 5 matches "5", and every matching row is updated, not just the
    ''' first.
    ''' </summary>
    Public Sub Set_Dato_Dt_Condicion(ByVal Dt As DataTable, ColumnaActualizar As Object, ColumnaCondicion As Object, Condicion As Object, Contenido As Object)
        Try
            For I = 0 To Dt.Rows.Count - 1
                If Get_Campo_Dt(Dt, ColumnaCondicion, I).ToString = Condicion.ToString Then
                    Set_Campo_Dt(Dt, ColumnaActualizar, Contenido, I)
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Returns the key code unchanged for the digits 0 to 9 and 0 for anything else, backspace
    ''' included.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short) As Short

        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If

    End Function


    ''' <summary>
    ''' A missing table or an empty column name gives 0, and so does a filter that matches no rows,
    ''' where Compute returns DBNull. columnName goes into the expression as is, so a name with
    ''' spaces must arrive already bracketed.
    ''' </summary>
    Public Function SumColumn(ByVal dt As DataTable, ByVal columnName As String, ByVal filter As String) As Decimal
        If dt Is Nothing OrElse String.IsNullOrEmpty(columnName) Then
            Return 0
        End If

        Try
            Dim Expression As String = String.Format("Sum({0})", columnName)
            Dim result As Object = Nothing
            If String.IsNullOrEmpty(filter) Then
                result = dt.Compute(Expression, Nothing)
            Else
                result = dt.Compute(Expression, filter)
            End If

            If result Is DBNull.Value Then
                Return 0
            End If
            Return Convert.ToDecimal(result)
        Catch ex As Exception
            Return 0
        End Try
    End Function

#Region "Envio de correo"

    ''' <param name="Host">smtp.live.com</param>
    ''' <param name="Port">25 </param>
    ''' <param name="EnableSsl">true</param>
    ''' <param name="UseDefaultCredentials">true</param>
    ''' <param name="Contraseña">*****</param>
    ''' <param name="Para">Correo destino</param>
    ''' <param name="Asunto">Asunto</param>
    ''' <param name="Mensaje">Cuerpo del mensaje</param>
    ''' <param name="Adjuntos">Determina la ruta de los archivos a enviar</param>
    Function Enviar_Correo(Host As String, Port As Integer, EnableSsl As Boolean, UseDefaultCredentials As Boolean, Usuario As String, Contraseña As String, Para As String, Asunto As String, Mensaje As String, Adjuntos As Object, Optional Copias As Object = Nothing) As Boolean
        ' Usuario is both the sender and the reply-to address. Entries of Copias are trimmed in
        ' place, which changes the caller's array, and blank entries are skipped. Attachment paths
        ' that Dir cannot find are skipped without error. A failure is rethrown, so callers see
        ' either True or an exception.
        Dim Correo As System.Net.Mail.MailMessage, Smtp As System.Net.Mail.SmtpClient, Archivo As System.Net.Mail.Attachment

        Try
            Correo = New System.Net.Mail.MailMessage(New System.Net.Mail.MailAddress(Usuario), New System.Net.Mail.MailAddress(Para))
            With Correo
                .Subject = Asunto
                .IsBodyHtml = False
                .Body = Mensaje
                .From = New System.Net.Mail.MailAddress(Usuario)
                .Priority = Net.Mail.MailPriority.Normal
                .SubjectEncoding = System.Text.Encoding.UTF8
                .BodyEncoding = System.Text.Encoding.UTF8
                If Not IsNothing(Copias) Then
                    For I = 0 To UBound(Copias)
                        Copias(I) = Trim(Copias(I))
                        If Copias(I) <> "" Then
                            .CC.Add(Copias(I))
                        End If
                    Next
                End If

                .ReplyTo = New System.Net.Mail.MailAddress(Usuario)
                If Not IsNothing(Adjuntos) Then
                    For I = 0 To UBound(Adjuntos)
                        If Dir(Adjuntos(I), FileAttribute.Normal) <> "" Then
                            Archivo = New System.Net.Mail.Attachment(Adjuntos(I))
                            .Attachments.Add(Archivo)
                        End If
                    Next
                End If

            End With

            Smtp = New System.Net.Mail.SmtpClient()
            Smtp.Host = Host
            Smtp.Port = Val(Port)
            Smtp.EnableSsl = EnableSsl
            Smtp.UseDefaultCredentials = UseDefaultCredentials
            ' Credentials is assigned after UseDefaultCredentials, and SmtpClient uses this later
            ' assignment, so Usuario and Contraseña are sent even when UseDefaultCredentials is
            ' True.
            Smtp.Credentials = New System.Net.NetworkCredential(Usuario, Contraseña)
            Smtp.Send(Correo)

            Return True

        Catch ex As Exception
            Enviar_Correo = False
            Throw ex
        Finally
            ' Disposing the message releases its attachments' files.
            If Not IsNothing(Correo) Then Correo.Dispose()
            If Not IsNothing(Smtp) Then Smtp.Dispose()
        End Try

    End Function

#End Region

#Region "Set o get_setting"


    ''' <summary>
    ''' Reads from the Visual Basic program-settings area of the current user's registry. When
    ''' Nombre is empty the application name is a fixed prefix plus Llave. Without ValorDefault, a
    ''' missing value returns "".
    ''' </summary>
    Public Function Get_Setting(Llave As Object, Seccion As String, Optional ValorDefault As Object = Nothing, Optional Nombre As String = "") As Object
        Try
            If Nombre = "" Then Nombre = "CarTaller\" & Llave

            If Not IsNothing(ValorDefault) Then
                Return GetSetting(Nombre, Seccion, Llave, ValorDefault)
            Else
                Return GetSetting(Nombre, Seccion, Llave)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Writes where Get_Setting reads: the prefix differs only in letter case, and registry key
    ''' names are not case-sensitive.
    ''' </summary>
    Public Sub Set_Setting(Llave As Object, Seccion As String, Valor As Object, Optional Nombre As String = "")
        Try
            If Nombre = "" Then Nombre = "Cartaller\" & Llave

            SaveSetting(Nombre, Seccion, Llave, Valor)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region

#Region "Correos"
    ''' <summary>
    ''' Runs one batch with two SELECT statements: table 0 holds the mail configuration and table 1
    ''' the client's address, and both must return a row or the indexing throws. A stored address
    ''' that fails ValidateEmail is offered for correction until it passes or the user clears it.
    ''' </summary>
    Function Enviar_Correo_documento(ByVal nit As String) As Boolean

        Dim con As New Conexion, ds As DataSet
        ds = con.Ejecutar("select SMTP, puerto, EmailSalida, clave, asunto, mensaje,ssl from configuracion " _
                                          & " select direccion from clientes where nit='" & Replace(nit, "'", "''") & "'")

        'validamos el correo
        Dim correo As String = ds.Tables(1).Rows(0).Item("Direccion").ToString.Trim

        While Not ValidateEmail(correo)
            ' Cancel returns an empty string, which ends the loop and skips sending.
            correo = InputBox("Verifique si el correo es valido ", "Ingresar Correo", correo)
            If correo = "" Then Exit While
        End While


        ' Only a successful send writes the confirmed address back to the client row. An empty
        ' address skips sending, and the function then returns False.
        If correo <> "" Then

            ' The ssl column goes through Val, so any nonzero value turns SSL on.
            ' UseDefaultCredentials is always True here, and the single attachment is the fixed
            ' factura.pdf under Path_APP.
            If Enviar_Correo(ds.Tables(0).Rows(0).Item("smtp").ToString.Trim, ds.Tables(0).Rows(0).Item("puerto").ToString.Trim, Val(ds.Tables(0).Rows(0).Item("ssl").ToString.Trim), True, ds.Tables(0).Rows(0).Item("emailSalida").ToString.Trim, ds.Tables(0).Rows(0).Item("clave").ToString.Trim, correo, ds.Tables(0).Rows(0).Item("asunto").ToString.Trim, ds.Tables(0).Rows(0).Item("mensaje").ToString.Trim, {Path_APP & "reportesPDF\factura.pdf"}) Then
                con.Execute("Update clientes set direccion='" & Replace(correo, "'", "''") & "' where nit = '" & Replace(nit, "'", "''") & "'")
                Enviar_Correo_documento = True
            Else
                Enviar_Correo_documento = False
            End If
        End If
        con.Close()

        ' The PDF is removed whether or not it was sent, and a failure to delete it is ignored.
        Try
            My.Computer.FileSystem.DeleteFile(Path_APP & "reportesPDF\factura.pdf")
        Catch ex As Exception
        End Try

    End Function

    Public Function ValidateEmail(ByVal email As String) As Boolean

        Dim r As New System.Text.RegularExpressions.Regex("\w+([\.-]?\w+)*@\w+([\.-]?\w+)*(\.\w{2,3})+")
        Dim mail As System.Text.RegularExpressions.Match = r.Match(email)
        Return mail.Success

    End Function

#End Region


#Region "Funciones nuevas"

    ''' <summary>
    ''' Inline completion for a key handler. Backspace moves the caret back one and reselects the
    ''' rest. For other keys, the text up to the caret (or the whole text when the caret is at 0 or
    ''' 1) is matched as a prefix against nit when numeric, otherwise against nombre. The first hit
    ''' replaces the text with the untyped tail selected: typing "Ju" with a row "Juan Perez" shows
    ''' "Juan Perez" with "an Perez" selected.
    ''' </summary>
    Public Sub Autocomplete(ByVal txt As TextBox, ByVal e As System.Windows.Forms.KeyEventArgs, tabla As String, campoRetornar As String, [where] As String)
        If e.KeyCode = Keys.Back Then
            If txt.SelectionStart > 0 Then
                txt.SelectionStart = txt.SelectionStart - 1
                txt.SelectionLength = Len(txt.Text)
            Else
                txt.Text = ""
            End If
        Else
            If txt.Text = "" Or e.KeyCode = Keys.Delete Then
                Exit Sub
            End If
            Dim Ini As Integer = txt.SelectionStart
            Dim valor As Object = txt.Text
            If Ini > 1 Then
                valor = Mid(txt.Text, 1, Ini)
            End If
            Dim dt As New DataTable
            If IsNumeric(valor) Then
                MySql = "Select top 1 nit from  " & tabla & " where nit like '" & Replace(valor, "'", "''") & "%'"
            Else
                MySql = "Select top 1 nombre from  " & tabla & " where nombre like '" & Replace(valor, "'", "''") & "%'"
            End If
            Abrir(dt, MySql)
            If dt.Rows.Count > 0 Then
                txt.Text = dt.Rows(0)(0).ToString
                txt.SelectionStart = Ini
                txt.SelectionLength = Len(txt.Text)

            End If
        End If
    End Sub


    ''' <summary>
    ''' Looks up v_clientes exactly, by nit when the text is numeric and otherwise by nombre. On a
    ''' hit the box shows the name and lbl the nit; otherwise the user is told and focus returns to
    ''' the box. Errors are shown, not thrown.
    ''' </summary>
    Public Sub Autocomplete_LostFocus(ByVal txt As TextBox, lbl As Label)
        Try
            txt.Text = txt.Text.Trim
            If txt.Text = "" Then
                Exit Sub
            End If
            Dim valor As Object = txt.Text
            Dim dt As New DataTable
            If IsNumeric(valor) Then
                MySql = "select nit,nombre from v_clientes where nit = '" & Replace(valor, "'", "''") & "'"
            Else
                MySql = "select nit,nombre from v_clientes where nombre = '" & Replace(valor, "'", "''") & "'"
            End If
            Abrir(dt, MySql)
            If dt.Rows.Count > 0 Then
                txt.Text = dt.Rows(0)(1).ToString
                lbl.Text = dt.Rows(0)(0).ToString
            Else
                Mensaje("Cliente no valido")
                txt.SelectAll()
                txt.Focus()
            End If
        Catch ex As Exception
            Mensaje("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' RutaOut is set only when the user confirms, and an empty Filtros shows all files.
    ''' buscarArchivo further down behaves the same way.
    ''' </summary>
    Public Function Buscar_Archivo(ByRef RutaOut As String, Optional Filtros As String = "") As Boolean
        Try
            Dim Worden As New OpenFileDialog()
            With Worden
                .Filter = Filtros
            End With

            If Worden.ShowDialog() = Windows.Forms.DialogResult.OK Then
                RutaOut = Worden.FileName
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the extension with its dot in upper case, such as ".PDF"; a name without an
    ''' extension gives "".
    ''' </summary>
    Public Function Get_Extension_Archivo(Ruta As String) As String
        Try
            Dim objFile As New FileInfo(Ruta)
            Return objFile.Extension.ToString.ToUpper

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' Trabaja con la libreria del Kernel32
    Private Declare Auto Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal procHandle As IntPtr, ByVal min As Integer, ByVal max As Integer) As Boolean

    ''' <summary>
    ''' Returns the first IPv4 address of this machine. When there is none, FirstOrDefault yields
    ''' Nothing and ToString throws.
    ''' </summary>
    Function getIp() As String
        Dim Host As System.Net.IPAddress() = System.Net.Dns.GetHostEntry(My.Computer.Name).AddressList()
        Return Host.FirstOrDefault(Function(ip) ip.AddressFamily = AddressFamily.InterNetwork).ToString()


    End Function

    ' Función para liberar la Memória RAM
    Public Sub LiberarMemoria()
        ' Passing -1 for both sizes asks Windows to trim the process's working set, moving pages
        ' out of physical memory; any error is ignored.
        Try
            Dim objProcess As System.Diagnostics.Process
            objProcess = System.Diagnostics.Process.GetCurrentProcess()
            ' Esta función realiza el proceso de liberación de memória de Windows
            SetProcessWorkingSetSize(objProcess.Handle, -1, -1)
            objProcess = Nothing
        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Appends sql2 to the caller's string, clearing it first when inicializar is True.
    ''' </summary>
    Public Sub A1(ByRef sql As String, sql2 As String, Optional inicializar As Boolean = False)
        If inicializar Then sql = ""
        sql = sql & sql2
    End Sub

    ''' <summary>
    ''' Opens a new Conexion for each call and keeps only the first result table. dt is ByRef, so
    ''' the caller's variable is replaced. Desconectar in Finally ignores a connection that failed
    ''' to be created.
    ''' </summary>
    Public Sub Abrir(ByRef dt As DataTable, sql As String)
        Dim cn As Conexion
        Try
            Conectar(cn)
            dt = cn.Ejecutar(sql).Tables(0)
        Catch ex As Exception
            Throw ex
        Finally
            Desconectar(cn)
        End Try

    End Sub

#Region "Funciones para manejo de imagenes"
    ''' <summary>
    ''' Reads the whole file into a byte array. FileShare.ReadWrite lets it open a file that another
    ''' process still has open for writing.
    ''' </summary>
    Public Function Devolver_Imagen_Byte_Por_Ruta(Ruta As String) As Byte()
        Dim Imagen As FileStream
        Dim BinarioImagen As MemoryStream

        Try
            BinarioImagen = New MemoryStream
            Imagen = New FileStream(Ruta, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

            ' Pasamos el contenido binario de la imagen a un array de bytes
            BinarioImagen.SetLength(Imagen.Length)
            Imagen.Read(BinarioImagen.GetBuffer, 0, Imagen.Length)

            Devolver_Imagen_Byte_Por_Ruta = BinarioImagen.GetBuffer()
            BinarioImagen.Flush()
            Imagen.Close()

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Pairs with Devolver_Byte_Por_Imagen: bytes saved from an image there can be turned back into
    ''' an Image here.
    ''' </summary>
    Public Function Devolver_Imagen_Byte_Por_Byte(Contenido As Byte()) As Image
        Dim BinarioImagen As MemoryStream, Imagen As System.Drawing.Image

        Try
            BinarioImagen = New MemoryStream(Contenido)
            ' The copy no longer needs the stream, which an image read from it does.
            Using Original As System.Drawing.Image = System.Drawing.Image.FromStream(BinarioImagen)
                Imagen = New Bitmap(Original)
            End Using
            BinarioImagen.Close()

            Devolver_Imagen_Byte_Por_Byte = Imagen

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Always encodes as BMP, whatever format the image was loaded from, and ToArray returns
    ''' exactly the bytes written.
    ''' </summary>
    Public Function Devolver_Byte_Por_Imagen(Imagen As Image) As Byte()
        Dim stream As New MemoryStream
        Imagen.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp)
        Return stream.ToArray

    End Function
#End Region

    Public Function buscarArchivo(ByRef RutaOut As String, Optional Filtros As String = "") As Boolean
        Try
            Dim Worden As New OpenFileDialog()
            With Worden
                .Filter = Filtros
            End With

            If Worden.ShowDialog() = DialogResult.OK Then
                RutaOut = Worden.FileName
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Campos and Valores are parallel arrays, such as Campos {"tipo","numero"} with Valores {"A",
    ''' 7}. The first row where every listed field equals its value supplies CampoDevolver. No match
    ''' gives Nothing, and an empty Campos array matches the first row.
    ''' </summary>
    Public Function GetDatoDtCondicion(Dt As DataTable, Campos As Object, Valores As Object, CampoDevolver As Object) As Object
        Try
            Dim flag As Boolean
            For Fila As Long = 0 To Dt.Rows.Count - 1
                flag = True

                For Indice As Long = 0 To UBound(Campos)
                    If Not Get_Campo_Dt(Dt, Campos(Indice), Fila) = Valores(Indice) Then
                        flag = False
                    End If

                    If Not flag Then
                        Exit For
                    End If
                Next

                If flag Then
                    Return Dt.Rows(Fila).Item(CampoDevolver)
                End If

            Next

            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Performs the same search as GetDatoDtCondicion over grid cells, so numeric entries in Campos
    ''' are column indexes, and the new-row placeholder, if present, is tested too.
    ''' </summary>
    Public Function GetDatoGridCondicion(Dgv As DataGridView, Campos As Object, Valores As Object, CampoDevolver As Object) As Object
        Try
            Try
                Dim flag As Boolean
                For Fila As Long = 0 To Dgv.Rows.Count - 1
                    flag = True

                    For Indice As Long = 0 To UBound(Campos)
                        If Not Get_Campo_Grid(Dgv, Campos(Indice), Fila) = Valores(Indice) Then
                            flag = False
                        End If

                        If Not flag Then
                            Exit For
                        End If
                    Next

                    If flag Then
                        Return Get_Campo_Grid(Dgv, CampoDevolver, Fila)
                    End If

                Next

                Return Nothing

            Catch ex As Exception
                Throw ex
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Errors are ignored, so a missing file is not a problem. Kill accepts wildcards, so a path
    ''' containing * or ? removes every match.
    ''' </summary>
    Public Sub eliminarArchivo(archivo As String)
        Try
            Kill(archivo)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Any existing file is removed first, with failures there ignored; WriteAllBytes then creates
    ''' or overwrites the file.
    ''' </summary>
    Public Sub crearArchivo(archivo As String, bytes As Byte())
        Try
            eliminarArchivo(archivo)
            System.IO.File.WriteAllBytes(archivo, bytes)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders.
    ''' </summary>
    Public Sub crearDirectorio(directorio As String)
        Try
            If Not System.IO.Directory.Exists(directorio) Then
                IO.Directory.CreateDirectory(directorio)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' With txt given, the message is written into that control with a leading space and coloured
    ''' by tipoMsg (1 blue, 2 red, 3 pink); other tipoMsg values keep the current colour. Without
    ''' txt a message box is shown: 2 as an error, 3 as a warning and anything else as information.
    ''' </summary>
    Public Sub Mensaje(msg As String, Optional ByRef txt As Object = Nothing, Optional tipoMsg As Integer = 1, Optional titulo As String = "Información")
        If Not IsNothing(txt) Then
            Select Case tipoMsg
                Case 1  'Normal
                    txt.ForeColor = Color.Blue
                Case 2  'Errores
                    txt.ForeColor = Color.Red
                Case 3  'Advertencia
                    txt.ForeColor = Color.DeepPink
            End Select
            txt.Text = " " & msg
        Else
            Select Case tipoMsg
                Case 2  'Errores
                    MessageBox.Show(msg, titulo, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Case 3  'Advertencia
                    MessageBox.Show(msg, titulo, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case Else
                    MessageBox.Show(msg, titulo, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        End If
    End Sub


    ' Recibe la ruta de un PDF y devuelve sus bytes
    Public Function Devolver_PDF_Byte_Por_Ruta(RutaArchivo As String) As Byte()
        ' Opens with OpenOrCreate, so a missing path creates an empty file; ReDim to -1 then gives
        ' a zero-element array, which is returned.
        Try
            Dim ObjFileStream As FileStream, Bytes() As Byte

            ObjFileStream = New FileStream(RutaArchivo, FileMode.OpenOrCreate, FileAccess.Read)

            ReDim Bytes(ObjFileStream.Length - 1)
            ObjFileStream.Read(Bytes, 0, Convert.ToInt32(ObjFileStream.Length))
            ObjFileStream.Close()

            Return Bytes

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' FileInfo.Length throws when the file does not exist.
    ''' </summary>
    Public Function Get_Tamaño_Archivo_Bytes(Ruta As String) As Double
        Try
            Dim objFile As New FileInfo(Ruta)
            Return objFile.Length

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas into String columns without trimming, so "a, b" yields a column " b", and a
    ''' repeated name throws. The split array is also left in the shared parametros field.
    ''' </summary>
    Public Function HacerDt(Columnas As String) As DataTable
        Dim Dt As DataTable

        Try
            Dt = New DataTable
            parametros = Nothing
            parametros = Columnas.Split(",")
            For I = 0 To UBound(parametros)
                Dt.Columns.Add(parametros(I))
            Next

            Return Dt

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The integer part and the cents are spelled separately, and assigning to the Integer Centavo
    ''' rounds the fraction. 12.5 gives "DOCE PESOS CON CINCUENTA CENTAVOS"; 12 gives "DOCE PESOS "
    ''' with a trailing space.
    ''' </summary>
    Public Function montoEnLetras(ByVal valor As Double) As String
        Dim Unidad As Long, Centavo As Integer
        Dim strtmp As String

        Unidad = Math.Floor(valor)
        'precisión de 2 dígitos (si es dólar podría ser 3)
        Centavo = ((valor - Unidad) * 100)
        strtmp = ""
        If Centavo > 0 Then
            strtmp = Num2Text(Unidad) & " PESOS CON " & Num2Text(Centavo) & " CENTAVOS"
        Else
            strtmp = Num2Text(Unidad) & " PESOS "
        End If

        montoEnLetras = strtmp

    End Function

    ''' <summary>
    ''' Cases are tested top to bottom, so the exact words are found before the range rules that
    ''' recurse on a remainder. 16 gives "DIECI" plus "SEIS", 45 gives "CUARENTA Y CINCO", and 2500
    ''' gives "DOS MIL QUINIENTOS". One is "UN", so 21 becomes "VEINTIUN".
    ''' </summary>
    Public Function Num2Text(value As Double) As String
        Select Case value
            Case 0 : Num2Text = "CERO"
            Case 1 : Num2Text = "UN"
            Case 2 : Num2Text = "DOS"
            Case 3 : Num2Text = "TRES"
            Case 4 : Num2Text = "CUATRO"
            Case 5 : Num2Text = "CINCO"
            Case 6 : Num2Text = "SEIS"
            Case 7 : Num2Text = "SIETE"
            Case 8 : Num2Text = "OCHO"
            Case 9 : Num2Text = "NUEVE"
            Case 10 : Num2Text = "DIEZ"
            Case 11 : Num2Text = "ONCE"
            Case 12 : Num2Text = "DOCE"
            Case 13 : Num2Text = "TRECE"
            Case 14 : Num2Text = "CATORCE"
            Case 15 : Num2Text = "QUINCE"
            Case Is < 20 : Num2Text = "DIECI" & Num2Text(value - 10)
            Case 20 : Num2Text = "VEINTE"
            Case Is < 30 : Num2Text = "VEINTI" & Num2Text(value - 20)
            Case 30 : Num2Text = "TREINTA"
            Case 40 : Num2Text = "CUARENTA"
            Case 50 : Num2Text = "CINCUENTA"
            Case 60 : Num2Text = "SESENTA"
            Case 70 : Num2Text = "SETENTA"
            Case 80 : Num2Text = "OCHENTA"
            Case 90 : Num2Text = "NOVENTA"
            Case Is < 100 : Num2Text = Num2Text(Int(value \ 10) * 10) & " Y " & Num2Text(value Mod 10)
            Case 100 : Num2Text = "CIEN"
            Case Is < 200 : Num2Text = "CIENTO " & Num2Text(value - 100)
            ' Joins the hundreds digit's word with "CIENTOS" without a space: 200 gives
            ' "DOSCIENTOS" and 300 gives "TRESCIENTOS".
            Case 200, 300, 400, 600, 800 : Num2Text = Num2Text(Int(value \ 100)) & "CIENTOS"
            Case 500 : Num2Text = "QUINIENTOS"
            Case 700 : Num2Text = "SETECIENTOS"
            Case 900 : Num2Text = "NOVECIENTOS"
            ' Splits into exact hundreds and the rest: 345 gives "TRESCIENTOS" plus a space plus
            ' "CUARENTA Y CINCO".
            Case Is < 1000 : Num2Text = Num2Text(Int(value \ 100) * 100) & " " & Num2Text(value Mod 100)
            Case 1000 : Num2Text = "MIL"
            Case Is < 2000 : Num2Text = "MIL " & Num2Text(value Mod 1000)
            Case Is < 1000000
                Num2Text = Num2Text(Int(value \ 1000)) & " MIL"
                If value Mod 1000 <> 0 Then Num2Text = Num2Text & " " & Num2Text(value Mod 1000)
            Case 1000000 : Num2Text = "UN MILLON"
            Case Is < 2000000 : Num2Text = "UN MILLON " & Num2Text(value Mod 1000000)
            Case Is < 1000000000000.0#
                ' The count of millions is spelled recursively and then the remainder is added.
                ' 3,200,000 gives "TRES MILLONES " followed by a space and "DOSCIENTOS MIL".
                Num2Text = Num2Text(Int(value / 1000000)) & " MILLONES "
                If (value - Int(value / 1000000) * 1000000) <> 0 Then Num2Text = Num2Text & " " & Num2Text(value - Int(value / 1000000) * 1000000)
            Case 1000000000000
                Num2Text = "UN BILLON"
            Case Is < 2000000000000.0#
                Num2Text = "UN BILLON " & Num2Text(value - Int(value / 1000000000000.0#) * 1000000000000.0#)
            Case Else
                Num2Text = Num2Text(Int(value / 1000000000000.0#)) & " BILLONES"
                If (value - Int(value / 1000000000000.0#) * 1000000000000.0#) <> 0 Then

                    Num2Text = Num2Text & " " & Num2Text(value - Int(value / 1000000000000.0#) * 1000000000000.0#)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 text with TripleDES using the key and IV fixed in this method, in the
    ''' provider's default CBC mode with PKCS7 padding, and returns Base64. The IV literal is eight
    ''' ASCII characters, matching the eight-byte block size.
    ''' </summary>
    Function Encriptar(Input As String) As String
        Dim Key() As Byte
        Dim IV() As Byte

        IV = System.Text.Encoding.ASCII.GetBytes("71762473")
        Key = Convert.FromBase64String("CLAVE_TDES_ENCRIPTAR_BASE64")

        Dim Buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(Input)
        Dim DES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        DES.Key = Key
        DES.IV = IV

        Return Convert.ToBase64String(DES.CreateEncryptor.TransformFinalBlock(Buffer, 0, Buffer.Length))
    End Function

    ''' <summary>
    ''' Uses the same IV as Encriptar. The text is restored only when this key literal decodes to
    ''' the same bytes as the one Encriptar uses; malformed Base64 or a mismatched key throws.
    ''' </summary>
    Function Desencriptar(Input As String) As String
        Dim KeyEncriptada() As Byte
        Dim IV() As Byte

        IV = System.Text.Encoding.ASCII.GetBytes("71762473")
        KeyEncriptada = Convert.FromBase64String("CLAVE_TDES_DESENCRIPTAR_BASE64")

        Dim Buffer As Byte() = System.Convert.FromBase64String(Input)
        Dim DES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        DES.Key = KeyEncriptada
        DES.IV = IV

        Desencriptar = System.Text.Encoding.UTF8.GetString(DES.CreateDecryptor.TransformFinalBlock(Buffer, 0, Buffer.Length))

    End Function

    ''' <summary>
    ''' Drives Excel through late-bound COM. Only visible columns are copied, with headers on sheet
    ''' row 1 and data from row 2, and empty cells are written as "". non_visible_columns counts the
    ''' visible columns written so far and gives the target sheet column. Excel is left open and
    ''' visible for the user.
    ''' </summary>
    Sub ExportarExcel(ByRef grid As DataGridView)
        Try
            If grid.Rows.Count = 0 Then
                Mensaje("No hay datos para exportar a excel")
                Exit Sub
            End If

            Dim oExcel As Object = CreateObject("Excel.Application")

            Dim oBook As Object = oExcel.Workbooks.add
            oExcel.Visible = True 'esta muestra el libro cuando se esta exportando

            Dim oSheet As Object = oExcel.ActiveSheet

            Dim X As Integer = 0
            Dim Y As Integer = 0
            Dim non_visible_columns As Integer = 0
            For X = 0 To grid.Columns.Count - 1
                If grid.Columns(X).Visible Then
                    non_visible_columns = non_visible_columns + 1
                    oSheet.Cells(1, non_visible_columns) = grid.Columns(X).HeaderText
                    Dim a As Integer = grid.Rows.Count
                    For Y = 0 To a - 1
                        Dim contenido As String = ""
                        If grid.Rows(Y).Cells(X).Value Is Nothing Then
                            oSheet.Cells(Y + 2, non_visible_columns) = contenido
                        Else
                            contenido = contenido & grid.Rows(Y).Cells(X).Value.ToString
                            oSheet.Cells(Y + 2, non_visible_columns) = contenido
                        End If
                    Next Y
                End If
            Next X
            ' Only columns A to Z are auto-fitted, so a 27th visible column keeps its default
            ' width.
            oSheet.Columns("A:Z").AutoFit()
            oSheet = Nothing
            oBook = Nothing
            oExcel = Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a string from fixed numbers, the first physical drive's serial number and NitEmpresa,
    ''' and compares it with serial. The result is True when they differ, or when reading the serial
    ''' or converting NitEmpresa fails, and False only on an exact match.
    ''' </summary>
    Function licencia(ByVal serial As String) As Boolean
        Dim dato As String, dato2 As String
        Dim med As New System.Management.ManagementObject("Win32_PhysicalMedia='\\.\PHYSICALDRIVE0'")
        Dim serie1 As String = ""
        Try
            licencia = False
            dato = Trim(med.Properties("SerialNumber").Value.ToString)
            dato2 = Val(71) & dato & Val(762) & Val(473) * NitEmpresa
            If dato2 <> serial Then
                licencia = True : Exit Function
            End If

        Catch Err As Exception
            MessageBox.Show(Err.Message)
            licencia = True
        End Try
    End Function

    ''' <summary>
    ''' Runs the query, shows its first table in an fBusquedas dialog and reports whether the user
    ''' made a selection. CamposDevolver is handed to the form when given, and replaced with the
    ''' form's value only after a selection. The connection and the form are closed in Finally.
    ''' </summary>
    Public Function Hacer_Busqueda(Consulta As String, Optional ByRef CamposDevolver As Object = Nothing, Optional Titulo As String = "", Optional SoloInformativo As Boolean = False) As Boolean
        Dim Busqueda As fBusquedas, Dt As DataTable
        Dim objcon As New Conexion

        Try
            '-Enviando la consulta que quiero mostrar en la grilla.
            Dt = New DataTable
            Dt = objcon.Ejecutar(Consulta).Tables(0)
            Busqueda = New fBusquedas(Dt, SoloInformativo)
            If Not IsNothing(CamposDevolver) Then Busqueda.CamposDevolver = CamposDevolver
            Busqueda.Titulo = Titulo
            Busqueda.ShowDialog()
            If Busqueda.HuboSeleccion Then
                CamposDevolver = Busqueda.CamposDevolver
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw ex
        Finally
            objcon.Close()
            Cerrar_Objeto(Busqueda)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same dialog flow as the overload above, but for a table already in memory, so no
    ''' connection is opened.
    ''' </summary>
    Public Function Hacer_Busqueda(Table As DataTable, Optional ByRef CamposDevolver As Object = Nothing, Optional Titulo As String = "", Optional SoloInformativo As Boolean = False) As Boolean
        Dim Busqueda As fBusquedas

        Try
            '-Enviando la consulta que quiero mostrar en la grilla.

            Busqueda = New fBusquedas(Table, SoloInformativo)
            If Not IsNothing(CamposDevolver) Then Busqueda.CamposDevolver = CamposDevolver
            Busqueda.Titulo = Titulo
            Busqueda.ShowDialog()
            If Busqueda.HuboSeleccion Then
                CamposDevolver = Busqueda.CamposDevolver
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Cerrar_Objeto(Busqueda)
        End Try
    End Function

    ''' <summary>
    ''' Returns the next number for document type dato: the highest stored numero plus one, or 1
    ''' when the type has no rows, so a maximum of 41 gives 42. Finally closes the connection if it
    ''' is still open and restores the normal cursor.
    ''' </summary>
    Public Function getConsecutivoDocumento(ByVal dato As String) As Integer
        Dim objcon As New Conexion

        Try
            Return objcon.Extraer_dato("Select numero = isnull(max(numero),0) +1 from documentos_enc WHERE TIPO='" & Replace(dato, "'", "''") & "'")

        Catch Err As Exception
            Throw Err

        Finally
            If Not IsNothing(objcon) Then
                If objcon.verificarConexion Then objcon.Close()
            End If
            NoReloj()
        End Try
    End Function
#End Region

End Module
