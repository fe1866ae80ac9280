' Wraps one SQL Server connection, opened from the "myConnectionString" configuration entry as
' soon as the object is built, and runs text queries, parameterized queries and stored procedures
' on it. The command, adapter and DataSet fields are replaced on every call, so each result is a
' fresh DataSet. The shared Transaccion field is attached to every command, so work between
' AbrirTransaccion and CerrarTransaccion or DevolerTransaccion runs in one transaction. Helper
' lookups (last ids, next document numbers, object existence, names, combo filling) are built on
' Ejecutar, Extraer_dato and EjecutarConParametros.
Imports System.Data.SqlClient
Imports System.Configuration
Public Class Conexion

    Protected SqlCon As SqlConnection
    Private SqlCmd As SqlCommand
    Private SqlDa As SqlDataAdapter
    Private Ds As DataSet
    ''' <summary>
    ''' Stays Nothing until AbrirTransaccion; while a local transaction is pending, ADO.NET requires
    ''' each command on the connection to carry it, which is why every method assigns it.
    ''' </summary>
    Dim Transaccion As SqlTransaction

    Sub New()
        ' The connection is opened here and stays open until Close, so every method can assume an
        ' open connection.
        Me.SqlCon = New SqlConnection(ConfigurationManager.ConnectionStrings("myConnectionString").ConnectionString())
        Me.SqlCon.Open()
    End Sub

    Function Ejecutar(ByVal Query As String) As DataSet
        SqlCmd = New SqlCommand
        SqlDa = New SqlDataAdapter
        Ds = New DataSet

        SqlCmd.Connection = SqlCon
        SqlCmd.CommandText = Query
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.Text
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Ds)

        Return Ds

    End Function
    Sub Execute(ByVal Query As String)
        SqlCmd = New SqlCommand

        SqlCmd.Connection = SqlCon
        SqlCmd.CommandText = Query
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.Text
        SqlCmd.ExecuteNonQuery()

    End Sub
    ''' <summary>
    ''' Parametros holds name/value pairs: even positions are names without "@", odd positions their
    ''' values; an odd-length array indexes past its end.
    ''' </summary>
    Function Ejecutar(ByVal Parametros As Array, ByVal Procedimiento As String) As DataSet
        SqlCmd = New SqlCommand
        SqlDa = New SqlDataAdapter
        Ds = New DataSet

        SqlCmd.Connection = SqlCon
        SqlCmd.CommandText = Procedimiento
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.StoredProcedure

        For i = 0 To UBound(Parametros) Step 2
            SqlCmd.Parameters.Add(New SqlParameter("@" & Parametros(i).ToString, Parametros(i + 1)))
        Next

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Ds)

        Ejecutar = Ds
    End Function

    ''' <summary>
    ''' Must come before CerrarTransaccion or DevolerTransaccion; otherwise those dereference a
    ''' Nothing field.
    ''' </summary>
    Sub AbrirTransaccion()
        Transaccion = SqlCon.BeginTransaction
    End Sub

    Sub CerrarTransaccion()
        Transaccion.Commit()
    End Sub

    Sub DevolerTransaccion()
        Transaccion.Rollback()
    End Sub
    Public Function verificarConexion() As Boolean
        If Me.SqlCon.State = ConnectionState.Open Then Return True Else Return False
    End Function

    Public Sub Close()

        If Not IsNothing(Me.SqlCon) Then
            Me.SqlCon.Close()
            Me.SqlCon.Dispose()
            ' Clears every connection pool in the process, not only this connection's pool.
            Call SqlConnection.ClearAllPools()
        End If

    End Sub


    ''' <summary>
    ''' Returns the column's maximum, or 0 when the table is empty: a NULL Max concatenated with ""
    ''' becomes "", and Val("") is 0. A maximum of 41 gives 41, not 42.
    ''' </summary>
    Function Get_Ultimo_Id(ByVal TablaId As String, ByVal CampoId As String, Optional ByVal Where As String = "") As Long
        Try
            If Where <> "" Then Where = " Where " + Where
            Get_Ultimo_Id = Val("" & Get_Dato_DB("Select Max(" & CampoId & ") From " & TablaId & Where))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the first cell of the first row, or "" when the query returns no rows; a NULL cell
    ''' is returned as DBNull.
    ''' </summary>
    Function Get_Dato_DB(ByVal Instruccion As String) As Object

        Try
            Dim Dt As New DataSet

            Dt = Ejecutar(Instruccion)

            If Dt.Tables(0).Rows.Count > 0 Then
                Get_Dato_DB = Dt.Tables(0).Rows(0).Item(0)
            Else
                Get_Dato_DB = ""
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Function Get_Tamaño_Campo(ByVal Tabla As String, ByVal Campo As String) As Long
        Try
            MySql = "Select c.length "
            S(" From sysobjects o")
            S(" Join syscolumns c On o.id = c.id")
            S(" Where o.name = @Tabla And o.xtype= 'U' And c.name = @Campo")

            ' Table and column names go in as @Tabla and @Campo; with no matching user-table
            ' column the function returns its default of 0.
            Dim DsCampo As DataSet = EjecutarConParametros(MySql, New Object() {"Tabla", "" & Tabla, "Campo", "" & Campo})
            If DsCampo.Tables(0).Rows.Count > 0 Then Get_Tamaño_Campo = Val("" & DsCampo.Tables(0).Rows(0).Item(0))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Function Existe_Objeto(ByVal Tipo As String, ByVal Objeto As String, Optional ByVal Campo As String = "")
        Try
            Dim Dt As New DataTable
            Dim MyTipo As String
            Dim Parametros As Object() = {"Objeto", "" & Objeto, "Campo", "" & Campo}

            Select Case Tipo
                Case "T" : MyTipo = "Select id from sysobjects WHERE (type='U' or (type='V' and category=0)) and name=@Objeto"
                Case "R" : MyTipo = "Select id from sysobjects WHERE type='TR' and name=@Objeto"
                Case "I" : MyTipo = "Select i.id From sysobjects s Join sysindexes i On s.id = i.id Where i.name = @Objeto"
                ' C and K first look up the table's id; if the table is missing, MyTipo keeps the
                ' table query, which returns no rows again, so the result is False.
                Case "C"
                    MyTipo = "Select id from sysobjects WHERE (type='U' or (type='V' and category=0)) and name=@Objeto"
                    Dt = EjecutarConParametros(MyTipo, Parametros).Tables(0)
                    If Dt.Rows.Count > 0 Then
                        MyTipo = "Select id,length from syscolumns WHERE id=" & Get_Campo_Dt(Dt, "id", 0) & " And name=@Campo"
                    End If
                Case "K"
                    MyTipo = "Select id from sysobjects WHERE (type='U' or (type='V' and category=0)) and name=@Objeto"
                    Dt = EjecutarConParametros(MyTipo, Parametros).Tables(0)
                    If Dt.Rows.Count > 0 Then
                        MyTipo = "Select id from sysindexes WHERE id=" & Get_Campo_Dt(Dt, "id", 0) & " And name=@Campo"
                    End If
                Case "P"
                    MyTipo = "Select id from sysobjects WHERE type='P' and name=@Objeto"
                Case "B"
                    MyTipo = "Select dbid from master..sysdatabases WHERE name=@Objeto"
                Case "F"
                    MyTipo = "Select id from sysobjects where xtype ='FN' and name = @Objeto"
            End Select

            Dt = EjecutarConParametros(MyTipo, Parametros).Tables(0)

            Existe_Objeto = Dt.Rows.Count <> 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Sub Llenar_Combo(ByVal Combo As ComboBox, ByVal CampoIndice As String, ByVal CampoMostrar As String, ByVal Tabla As String, Optional ByVal CamposOrdernar As String = "", Optional ByVal Where As String = "", Optional ByVal IniSinSeleccion As Boolean = False)
        Dim Dt As New DataTable
        Try
            MySql = "Select " & CampoIndice & ", " & CampoMostrar
            S(" From " & Tabla)
            If Where <> "" Then S(" Where " & Where)
            If CamposOrdernar <> "" Then S(" Order By " & CamposOrdernar)

            Dt = Ejecutar(MySql).Tables(0)

            ' Adds a placeholder row at index 0 with value -1, so CampoIndice must hold a type
            ' that accepts -1.
            Dim R As DataRow = Dt.NewRow()
            R(CampoIndice) = -1
            R(CampoMostrar) = "-Seleccione-"

            Dt.Rows.InsertAt(R, 0)

            Combo.DataSource = Dt
            Combo.DisplayMember = CampoMostrar
            Combo.ValueMember = CampoIndice
            ' Selecting -1 shows the placeholder instead of the first real row.
            If IniSinSeleccion Then Combo.SelectedValue = -1
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Function Devolver_Dt_Terceros() As DataTable
        Try
            Dim Dt As New DataTable
            MySql = "Select nombres From terceros Order By nombres"
            Dt = Ejecutar(MySql).Tables(0)
            Return Dt
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the first cell as a String, or Nothing when there are no rows.
    ''' </summary>
    Function Extraer_dato(ByVal Query As String) As String

        Dim Dato As String = String.Empty
        SqlCmd = New SqlCommand
        SqlDa = New SqlDataAdapter
        Ds = New DataSet
        SqlCmd.Connection = SqlCon
        SqlCmd.CommandText = Query
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.Text
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Ds)

        If Ds.Tables(0).Rows.Count > 0 Then
            Dato = Ds.Tables(0).Rows(0).Item(0)
        Else

            Dato = Nothing

        End If

        Return Dato

    End Function
    ''' <summary>
    ''' Joins nombre and both surnames with single spaces; it needs a matching client row, because
    ''' Rows(0) fails on an empty result.
    ''' </summary>
    Function Extraer_nombre(ByVal cedula As String) As String

        Dim nombre As String = String.Empty
        SqlCmd = New SqlCommand
        SqlDa = New SqlDataAdapter
        Ds = New DataSet

        SqlCmd.Connection = SqlCon
        SqlCmd.CommandText = "select nombre,apellido_1,apellido_2 from clientes where nit=@cedula"
        SqlCmd.Parameters.AddWithValue("@cedula", "" & cedula)
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.Text
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Ds)
        nombre = Ds.Tables(0).Rows(0).Item(0) & " " & Ds.Tables(0).Rows(0).Item(1) & " " & Ds.Tables(0).Rows(0).Item(2)
        Return nombre

    End Function
    Function Extraer_nombre(ByVal cedula As String, ByVal tipo As String) As String

        Dim nombre As String = String.Empty
        SqlCmd = New SqlCommand
        SqlDa = New SqlDataAdapter
        Ds = New DataSet
        Dim Query As String
        ' tipo is a string compared with numbers: "2" picks Proveedor, "3" picks Empleado, any
        ' other number picks Cliente.
        Select Case tipo
            Case 2
                Query = "select nombre,apellido_1,apellido_2 from clientes where tipo_usuario='Proveedor' and nit=@cedula"
            Case 3
                Query = "select nombre,apellido_1,apellido_2 from clientes where tipo_usuario='Empleado' and nit=@cedula"
            Case Else
                Query = "select nombre,apellido_1,apellido_2 from clientes where tipo_usuario='Cliente' and nit=@cedula"
        End Select

        SqlCmd.Connection = SqlCon
        SqlCmd.CommandText = Query
        SqlCmd.Parameters.AddWithValue("@cedula", "" & cedula)
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.Text
        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Ds)

        If Ds.Tables(0).Rows.Count > 0 Then
            nombre = Ds.Tables(0).Rows(0).Item(0) & " " & Ds.Tables(0).Rows(0).Item(1) & " " & Ds.Tables(0).Rows(0).Item(2)
        Else
            ' Unlike the one-argument overload, no match returns Nothing instead of failing.
            nombre = Nothing
        End If

        Return nombre

    End Function
    ''' <summary>
    ''' isnull turns an empty orden_enc into 0, so the first number is 1; with a maximum of 57 it
    ''' returns 58.
    ''' </summary>
    Function Numero_Siguiente() As Integer
        Try
            Dim MyNumero As Integer = Val(Extraer_dato("select numero = isnull(max(numero),0) from orden_enc") & "") + 1
            Return MyNumero
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The maximum is taken only among rows of the given tipo, so each type has its own sequence
    ''' starting at 1.
    ''' </summary>
    Function Numero_Siguiente_documento(ByVal tipo As String) As Integer
        Try
            Dim DsTipo As DataSet = EjecutarConParametros("select numero = isnull(max(numero),0) from documentos_enc where tipo = @tipo", New Object() {"tipo", "" & tipo})
            Dim MyNumero As Integer = Val(DsTipo.Tables(0).Rows(0).Item(0) & "") + 1
            Return MyNumero
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Function Numero_Cotizacion() As Integer
        Try
            Dim MyNumero As Integer = Val(Extraer_dato("select numero = isnull(max(numero),0) from orden_cotizacion_enc ") & "") + 1
            Return MyNumero
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the facturas column factura, not numero, and adds one the same way.
    ''' </summary>
    Function Numero_Siguiente_factura() As Integer
        Try
            Dim MyNumero As Integer = Val(Extraer_dato("select factura = isnull(max(factura),0) from facturas") & "") + 1
            Return MyNumero
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Untyped return holds a DataSet; callers reach .Tables through it. Parameters follow the same
    ''' name/value pairing as the stored-procedure overload of Ejecutar.
    ''' </summary>
    Function EjecutarConParametros(ByVal Query As String, ByVal Parametros As Array)

        SqlCmd = New SqlCommand
        SqlDa = New SqlDataAdapter
        Ds = New DataSet

        SqlCmd.Connection = SqlCon
        ' A timeout of 0 lets the command run without a time limit.
        SqlCmd.CommandTimeout = 0
        SqlCmd.CommandText = Query
        SqlCmd.Transaction = Transaccion
        SqlCmd.CommandType = CommandType.Text

        For i = 0 To UBound(Parametros) Step 2
            SqlCmd.Parameters.Add(New SqlParameter("@" & Parametros(i).ToString, Parametros(i + 1)))
        Next

        SqlDa.SelectCommand = SqlCmd
        SqlDa.Fill(Ds)

        Return Ds
    End Function

End Class
