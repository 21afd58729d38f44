' A form that, on load, passes up to eleven command-line arguments to Main and then disposes
' itself.
Option Strict Off
Option Explicit On 

Public Class Startup

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub Startup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        ' Eleven slots, indices 0 to 10; extra arguments are dropped and unfilled slots stay
        ' Nothing.
        Dim args(10) As String
        For i = 0 To My.Application.CommandLineArgs.Count - 1
            If i < 11 Then
                args(i) = My.Application.CommandLineArgs.Item(i)
            End If
        Next
        Main(args)
        Me.Dispose(True)
    End Sub
End Class
