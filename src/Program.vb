Imports System.Windows.Forms
Imports System.Threading

Module Program
    Public SelectedFile As String
    Public CurrentGauge As GaugeCollection
    ''' <summary>
    ''' A backslash is appended only where StartupPath lacks one, so there is exactly one trailing
    ''' separator, and a share path keeps its leading double backslash.
    ''' </summary>
    Public AppFolder As String = If(Application.StartupPath.EndsWith("\"), Application.StartupPath, Application.StartupPath & "\")
    Public TemplateFolder As String = System.IO.Path.Combine(AppFolder, "gauges")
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

        MsgBox(args.ExceptionObject.ToString)

    End Sub

    Friend Sub OnThreadException(ByVal sender As Object, ByVal args As System.Threading.ThreadExceptionEventArgs)

        MsgBox(args.Exception.Message)

    End Sub

End Module
