' Runs the program's own Main form on a thread of its own, with its message loop, as the program does.
Module Ventana

    Function Abrir() As BuscaElemento.Main
        Dim Forma As BuscaElemento.Main = Nothing
        Dim Lista As New ManualResetEvent(False)
        Dim Hilo As New Thread(Sub()
                                   Forma = New BuscaElemento.Main()
                                   AddHandler Forma.Shown, Sub() Lista.Set()
                                   Application.Run(Forma)
                               End Sub)
        Hilo.SetApartmentState(ApartmentState.STA)
        Hilo.IsBackground = True
        Hilo.Start()
        Assert.True(Lista.WaitOne(20000), "the window did not open")
        Return Forma
    End Function

    Sub Cerrar(ByVal Forma As Form)
        Forma.Invoke(Sub() Forma.Close())
    End Sub

End Module
