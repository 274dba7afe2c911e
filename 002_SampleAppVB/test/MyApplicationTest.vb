Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualStudio.TestTools.UnitTesting

'''<summary>
'''Starts SampleAppVB through its own My.Application framework, as its startup object does; needs an
'''X display.
'''</summary>
<TestClass()> _
Public Class MyApplicationTest

    <TestMethod()> _
    Public Sub RunShowsForm1()
        Dim app As WindowsFormsApplicationBase = CType(Activator.CreateInstance( _
            GetType(SampleAppVB.Form1).Assembly.GetType("SampleAppVB.My.MyApplication")), WindowsFormsApplicationBase)
        Dim shown As String = Nothing
        ' Once the message loop idles, the main form is up: note it and close it, which ends Run.
        Dim onIdle As EventHandler = Sub(sender As Object, e As EventArgs)
                                         If shown Is Nothing Then
                                             shown = Application.OpenForms(0).Name
                                             Application.OpenForms(0).Close()
                                         End If
                                     End Sub
        AddHandler Application.Idle, onIdle
        app.Run(New String() {})
        RemoveHandler Application.Idle, onIdle
        Assert.AreEqual("Form1", shown)
    End Sub

End Class
