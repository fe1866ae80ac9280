''' <summary>
''' Shows a DataTable in a grid so the user can pick a row, and hands values from that row back to
''' the caller. Before showing the form, the caller fills the CamposDevolver array; each entry is
''' passed to Get_Campo_Grid with the current row index. The result overwrites that same slot, so
''' the array must be refilled before the form is reused. A double-click or Enter sets HuboSeleccion
''' and hides the form rather than closing it. This keeps the instance and its returned values
''' readable. In informative mode, selection is disabled and the grid is only for viewing.
''' </summary>
Public Class fBusquedas
    Public CamposDevolver
    Public HuboSeleccion As Boolean
    Public Titulo As String
    ''' <summary>
    ''' When True, both selection handlers exit at once, so HuboSeleccion stays False and
    ''' CamposDevolver is left untouched.
    ''' </summary>
    Private SoloInformativo As Boolean
    Sub New(ByVal Dt As DataTable, Optional ByVal Informativo As Boolean = False)
        InitializeComponent()
        DgvBusquedas.DataSource = Dt
        SoloInformativo = Informativo
    End Sub

    Private Sub fBusquedas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Closing by Escape here never sets HuboSeleccion, so the caller sees no selection.
            If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Enter Then
                Me.Close()
            End If
        Catch ex As Exception
            E_Mensaje(ex.Message)
        End Try
    End Sub

    Private Sub fBusquedas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DgvBusquedas.AutoResizeColumns()
        ' An empty title becomes TituloAplicacion in informative mode, or "Seleccione un registro"
        ' when a pick is expected.
        If Titulo = "" Then
            Titulo = TituloAplicacion
            If SoloInformativo = False Then Titulo = "Seleccione un registro"
        End If
        Me.Text = Titulo
        DgvBusquedas.Focus()

    End Sub

    Private Sub DgvBusquedas_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvBusquedas.CellDoubleClick
        Try
            ' A RowIndex of -1 is a header double-click and is ignored. The values are read from
            ' CurrentRow, not from e.RowIndex.
            If e.RowIndex = -1 Or SoloInformativo = True Then Exit Sub
            For I = 0 To UBound(CamposDevolver)
                CamposDevolver(I) = Get_Campo_Grid(DgvBusquedas, CamposDevolver(I), DgvBusquedas.CurrentRow.Index)
            Next
            HuboSeleccion = True
            Me.Hide()
        Catch ex As Exception
            E_Mensaje(ex.Message)
        End Try
    End Sub

    Private Sub DgvBusquedas_KeyDown(sender As Object, e As KeyEventArgs) Handles DgvBusquedas.KeyDown
        Try
            If SoloInformativo = True Then Exit Sub
            If e.KeyCode = Keys.Enter Then
                ' With no rows, the form hides without setting HuboSeleccion, so the caller treats
                ' it as no selection.
                If DgvBusquedas.Rows.Count = 0 Then
                    Me.Hide()
                    Exit Sub
                End If
                ' pasa el codigo retornable
                For I = 0 To UBound(CamposDevolver)
                    ' I tiene que ser la posicion a devolver
                    CamposDevolver(I) = Get_Campo_Grid(DgvBusquedas, CamposDevolver(I), DgvBusquedas.CurrentRow.Index)
                Next
                HuboSeleccion = True
                Me.Hide()
            End If
        Catch ex As Exception
            E_Mensaje(ex.Message)
        End Try
    End Sub
End Class
