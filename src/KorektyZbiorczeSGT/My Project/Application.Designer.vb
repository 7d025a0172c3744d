Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Start programu (MyType WindowsForms): oknem głównym jest domyślna instancja Form1.
    ''' </summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
            ' The program reads numbers with a decimal comma (Form1 turns "." into "," before parsing), as on a
            ' Polish Windows; under another system culture (Mono takes it from LANG) that one is set here.
            Global.System.Threading.Thread.CurrentThread.CurrentCulture = New Global.System.Globalization.CultureInfo("pl-PL")
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.KorektyZbiorczeSGT.Form1
        End Sub
    End Class
End Namespace
