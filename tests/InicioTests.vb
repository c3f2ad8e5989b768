Public Class InicioTests

    <Fact>
    Sub LaVentanaAbreConSusRecursosYControles()
        Dim Forma = Ventana.Abrir()
        Try
            Assert.True(Forma.Visible)
            Assert.NotNull(CType(Forma.Controls("PictureBox1"), PictureBox).Image)
            Assert.Equal(17, Forma.Controls.Count)
            Assert.Equal("Buscar", Forma.Controls("btnBuscar").Text)
            Assert.False(Forma.Controls("btnCancelar").Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

End Class
