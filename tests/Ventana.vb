Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Opens the program's own Main form on one window thread with its message loop, as the program
' does (Mono's Windows Forms posts every worker's events to the first such thread), and starts
' the SQL Server stand-in on a free loopback port.
Module Ventana

    Private Hilo As Control

    Function Abrir(Optional ByVal Conexion As String = Nothing) As BuscaElemento.Main
        If Hilo Is Nothing Then
            Dim Listo As New ManualResetEvent(False)
            Dim Fallo As Exception = Nothing
            Dim Bucle As New Thread(Sub()
                                        Try
                                            Hilo = New Control()
                                            Hilo.CreateControl()
                                        Catch ex As Exception
                                            Fallo = ex
                                        End Try
                                        Listo.Set()
                                        Application.Run()
                                    End Sub)
            Bucle.SetApartmentState(ApartmentState.STA)
            Bucle.IsBackground = True
            Bucle.Start()
            Listo.WaitOne()
            If Fallo IsNot Nothing Then Throw New Exception("the window thread did not start", Fallo)
        End If
        Dim Forma As BuscaElemento.Main = Hilo.Invoke(Function()
                                                          Dim Nueva As New BuscaElemento.Main()
                                                          Nueva.Show()
                                                          If Conexion IsNot Nothing Then Nueva.txtConnectionString.Text = Conexion
                                                          Return Nueva
                                                      End Function)
        Return Forma
    End Function

    Sub EnVentana(ByVal Forma As Form, ByVal Accion As Action)
        Forma.Invoke(Accion)
    End Sub

    ' Polls on the window's own thread, so a worker's completion is seen whole.
    Sub Espera(ByVal Forma As Form, ByVal Condicion As Func(Of Boolean))
        Dim Limite As DateTime = DateTime.Now.AddSeconds(40)
        While Not CBool(Forma.Invoke(Condicion))
            Assert.True(DateTime.Now < Limite, "timed out")
            Thread.Sleep(20)
        End While
    End Sub

    Sub Cerrar(ByVal Forma As Form)
        EnVentana(Forma, Sub() Forma.Close())
    End Sub

    Function PuertoLibre() As Integer
        Dim Escucha As New TcpListener(IPAddress.Loopback, 0)
        Escucha.Start()
        PuertoLibre = CType(Escucha.LocalEndpoint, IPEndPoint).Port
        Escucha.Stop()
    End Function

    ' Starts the stand-in with the given script; returns the connection string that reaches it.
    Function Sustituto(ByVal Script As String) As String
        Dim Puerto As Integer = PuertoLibre()
        Dim Servidor As New Thread(Sub() SqlServer.Program.Main(New String() {Puerto.ToString(), Script}))
        Servidor.IsBackground = True
        Servidor.Start()
        Dim Limite As DateTime = DateTime.Now.AddSeconds(20)
        Do
            Try
                Using Cliente As New TcpClient("127.0.0.1", Puerto)
                End Using
                Exit Do
            Catch ex As SocketException
                Assert.True(DateTime.Now < Limite, "the stand-in did not start")
                Thread.Sleep(50)
            End Try
        Loop
        Return Cadena(Puerto)
    End Function

    ' Starts the stand-in with a script of the given text, which it reads before it listens.
    Function SustitutoCon(ByVal Texto As String) As String
        Dim Script As String = Path.GetTempFileName()
        File.WriteAllText(Script, Texto)
        Try
            Return Sustituto(Script)
        Finally
            File.Delete(Script)
        End Try
    End Function

    Function Cadena(ByVal Puerto As Integer) As String
        Return "Data Source=127.0.0.1," & Puerto & ";Initial Catalog=bd;User ID=user;Password=pwd"
    End Function

End Module
