Imports System.Windows.Forms
Imports System.Threading

Module Program
    Public SelectedFile As String
    Public CurrentGauge As GaugeCollection
    ''' <summary>
    ''' Appending a backslash and then collapsing doubles leaves exactly one trailing separator
    ''' whether or not StartupPath already ends in one.
    ''' </summary>
    Public AppFolder As String = (Application.StartupPath & "\").Replace("\\", "\")
    Public ImageFolder As String = System.IO.Path.Combine(AppFolder, "gauges")
    Friend MainForm As New MainForm

    <STAThread()> _
    Friend Sub Main()
        Try
            Dim currentDomain As AppDomain = AppDomain.CurrentDomain
            AddHandler currentDomain.UnhandledException, AddressOf OnUnhandledException
            ' ThreadException catches errors raised on the UI message loop; UnhandledException
            ' only reports errors from other threads.
            AddHandler Application.ThreadException, AddressOf OnThreadException

            ' ShowDialog runs the message loop here in place of Application.Run.
            MainForm.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Friend Sub OnUnhandledException(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)

        MsgBox(args.ToString)

    End Sub

    Friend Sub OnThreadException(ByVal sender As Object, ByVal args As System.Threading.ThreadExceptionEventArgs)

        MsgBox(args.Exception.Message)

    End Sub

End Module
