' Starts the WPF application with MainWindow unless any argument begins with /c or /p, in which
' case Main returns at once. Before starting, it sets en-US as the default thread culture and UI
' culture. An argument beginning with /s passes True for MainWindow's simulation flag.
Imports System.Globalization
Imports System.Windows

Public Class Launcher

    Public Const UseFixedClientSize As Boolean = False
    Public Shared ReadOnly FixedClientSize As New Size(1280, 720)

    <STAThread>
    Public Shared Sub Main(args As String())

        If Not StartsWith(args, "/c", "/p") Then

            SetCulture()

            Dim simulation As Boolean = StartsWith(args, "/s")
            Dim app As New Application
            app.Run(New MainWindow(simulation))

        End If
    End Sub

    Private Shared Function StartsWith(args() As String,
                                       ParamArray parameters() As String) As Boolean

        For Each prefix In parameters

            If args.Any(Function(arg) arg.StartsWith(prefix)) Then
                Return True
            End If

        Next

        Return False

    End Function

    Private Shared Sub SetCulture()

        Dim culture As New CultureInfo("en-US")
        CultureInfo.DefaultThreadCurrentCulture = culture
        CultureInfo.DefaultThreadCurrentUICulture = culture

    End Sub

End Class
