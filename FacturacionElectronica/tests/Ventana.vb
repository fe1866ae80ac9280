''' <summary>
''' Drives the real window: shows it, answers its dialogs and calls its handlers as a click does.
''' </summary>
Public Class Ventana
    Implements IDisposable

    Public ReadOnly Form As New frmFacturaElectronica
    ''' <summary>The text of each message box, answered with Respuesta.</summary>
    Public ReadOnly Mensajes As New List(Of String)
    Public Respuesta As DialogResult = DialogResult.Yes
    ''' <summary>The table that the last fBusquedas dialog showed before it was closed.</summary>
    Public Detalle As DataTable
    Private WithEvents Reloj As New Timer With {.Interval = 50}

    Sub New()
        ' The window runs the generator from the repository's root, laid out by ventana.sh --preparar.
        Dim Raiz As String = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(Raiz, "db"))
            Raiz = IO.Path.GetDirectoryName(Raiz)
        End While
        IO.Directory.SetCurrentDirectory(Raiz)
        Reloj.Start()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Function Control(Of T As Control)(Nombre As String) As T
        Return CType(Form.Controls.Find(Nombre, True)(0), T)
    End Function

    Public ReadOnly Property Grid As DataGridView
        Get
            Return Control(Of DataGridView)("DgvEnviado")
        End Get
    End Property

    ''' <summary>The document ids (d.id) that the grid shows.</summary>
    Public Function Ids() As List(Of Integer)
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(r.Cells("Id").Value)).ToList()
    End Function

    Public Function Fila(Id As Integer) As DataGridViewRow
        Return Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("Id").Value) = Id)
    End Function

    ''' <summary>Checks both date pickers with these bounds.</summary>
    Public Sub Fechas(Desde As Date, Hasta As Date)
        Dim Inf = Control(Of DateTimePicker)("DtpFechaInf"), Sup = Control(Of DateTimePicker)("DtpFechaSup")
        Inf.Value = Desde : Inf.Checked = True
        Sup.Value = Hasta : Sup.Checked = True
    End Sub

    Public Sub Cargar()
        Control(Of Button)("BtnCargar").PerformClick()
    End Sub

    ''' <summary>A click on a cell of the grid; Fila Nothing clicks the column's header.</summary>
    Public Sub Clic(Columna As String, Optional Fila As DataGridViewRow = Nothing)
        If Fila IsNot Nothing Then Grid.CurrentCell = Fila.Cells(Columna)
        Manejador("DgvEnviado_CellClick", New DataGridViewCellEventArgs(Grid.Columns(Columna).Index, If(Fila Is Nothing, -1, Fila.Index)))
    End Sub

    Public Sub Manejador(Nombre As String, Argumentos As EventArgs)
        GetType(frmFacturaElectronica).GetMethod(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form, Argumentos})
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each Abierto As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Abierto.GetType.Name = "MessageBoxForm" Then
                Mensajes.Add(CStr(Abierto.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Abierto)))
                Abierto.DialogResult = Respuesta
            ElseIf TypeOf Abierto Is fBusquedas AndAlso Abierto.Visible Then
                Detalle = CType(CType(Abierto.Controls.Find("DgvBusquedas", True)(0), DataGridView).DataSource, DataTable)
                Abierto.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs a test procedure of tests/datos.sql through the window's own Conexion.</summary>
    Public Shared Function Proc(Nombre As String, ParamArray Parametros As Object()) As DataSet
        Dim Cnx As New Conexion
        Try
            Return Cnx.Ejecutar(Parametros, Nombre)
        Finally
            Cnx.Close()
        End Try
    End Function

    Public Shared Sub Documento(Id As Integer, Modelo As Integer, Estado As Integer, Optional Fecha As String = "2023-05-10")
        Proc("prueba_documento", "nuevo", Id, "modelo", Modelo, "estado", Estado)
        Proc("prueba_cambiar", "id", Id, "campo", "fecha", "valor", Fecha)
    End Sub

    Public Shared Function EstadoEnBase(Id As Integer) As Integer
        Return CInt(Proc("prueba_estado", "id", Id).Tables(0).Rows(0)("id_estado"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Reloj.Stop()
        Form.Close()
        Form.Dispose()
    End Sub
End Class
