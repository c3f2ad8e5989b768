''' <summary>
''' Checks that the assembly's entry point is declared in Main and that a freshly opened form is
''' visible, with its image loaded, 17 top-level controls and cancel disabled.
''' </summary>
Public Class InicioTests

    <Fact>
    Sub LaVentanaAbreConSusRecursosYControles()
        Assert.Equal(GetType(BuscaElemento.Main), GetType(BuscaElemento.Main).Assembly.EntryPoint.DeclaringType)
        Dim Forma = Ventana.Abrir()
        Try
            Assert.True(Forma.Visible)
            Assert.NotNull(Forma.PictureBox1.Image)
            Assert.Equal(17, Forma.Controls.Count)
            Assert.False(Forma.btnCancelar.Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

End Class
