Option Strict On
Option Explicit On

Imports System.Threading

Namespace EpubValidation
    ''' <summary>アプリケーションの開始処理を提供します。</summary>
    Friend Module Program
        <STAThread>
        Public Sub Main()
            ' Exception routing is set before any form exists. CatchException sends UI-thread
            ' exceptions to OnThreadException, and the message loop keeps running afterwards;
            ' exceptions from other threads reach OnUnhandledException. The rendering settings
            ' must also come before MainForm is created.
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, AddressOf OnThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Application.Run(New WordToVerticalEpub.MainForm())
        End Sub

        ''' <summary>
        ''' The message is a fixed text, plus a blank line and the exception's message when one is
        ''' available. A null or blank message leaves the fixed text alone.
        ''' </summary>
        Private Sub OnThreadException(sender As Object, e As ThreadExceptionEventArgs)
            Dim message As String = App.Strings.StringTable.GetString700()
            If e IsNot Nothing AndAlso e.Exception IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(e.Exception.Message) Then
                message = message & Environment.NewLine & Environment.NewLine & e.Exception.Message
            End If
            MessageBox.Show(message, App.Strings.StringTable.GetString701(), MessageBoxButtons.OK, MessageBoxIcon.[Error])
        End Sub

        Private Sub OnUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
            ' Everything runs inside an empty Catch, so a failure while building or showing the
            ' message cannot raise a second exception from this handler.
            Try
                Dim message As String = App.Strings.StringTable.GetString702()
                Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
                If ex IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ex.Message) Then
                    message = message & Environment.NewLine & Environment.NewLine & ex.Message
                End If
                MessageBox.Show(message, App.Strings.StringTable.GetString703(), MessageBoxButtons.OK, MessageBoxIcon.[Error])
            Catch
            End Try
        End Sub
    End Module
End Namespace
