''' <summary>
''' Modal-style message box whose title falls back to TituloAplicacion when none is given. With
''' barra set, it adds a vertical scrollbar, a border and a copy button for long texts. Closing the
''' form disposes it, so each message needs a new instance.
''' </summary>
Public Class fMensaje
    Sub New(ByVal men As String, Optional ByVal titulo As String = "", Optional ByVal ColorMensaje As String = "", Optional ByVal barra As Boolean = False)
        Try
            InitializeComponent()

            If titulo = "" Then
                Me.Text = TituloAplicacion
            Else
                Me.Text = titulo
            End If
            If barra = True Then
                Txtmensaje.ScrollBars = ScrollBars.Vertical
                Txtmensaje.BorderStyle = BorderStyle.FixedSingle
                Btcopiar.Visible = True
            End If
            Txtmensaje.Text = men
            ' The form is not shown yet at this point, so Load repeats the focus call.
            Btaceptar.Focus()
        Catch ex As Exception
            E_Mensaje(ex.Message)
        End Try
    End Sub

    Private Sub Btaceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btaceptar.Click
        Me.Close()
    End Sub

    Private Sub fMensaje_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Disposing on close frees the instance, so it can't be shown again afterwards.
        Me.Dispose()
    End Sub

    Private Sub fMensaje_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Btaceptar.Focus()
    End Sub

    Private Sub Btcopiar_Click(sender As Object, e As EventArgs) Handles Btcopiar.Click
        ' Clearing first leaves the full message text as the only clipboard content.
        Clipboard.Clear()
        Clipboard.SetText(Txtmensaje.Text)
    End Sub
End Class
