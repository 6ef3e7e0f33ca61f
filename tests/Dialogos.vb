Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs a test's forms on a fresh thread of their own (the program ends a thread's message loop
''' with Application.ExitThread, which would reach the next test), while another thread answers
''' each modal message box that opens (MsgBox, MessageBox: found among Application.OpenForms) and
''' keeps its text; an InputBox or a file dialog gets the next of Entradas.
''' </summary>
Public Class Dialogos
    Private ReadOnly textos As New List(Of String)
    Public Property Respuesta As DialogResult = DialogResult.OK
    Public ReadOnly Entradas As New Queue(Of String)

    ''' <summary>The texts answered since the last call.</summary>
    Public Function Tomar() As List(Of String)
        SyncLock textos
            Dim copia = textos.ToList()
            textos.Clear()
            Return copia
        End SyncLock
    End Function

    Public Shared Sub Probar(prueba As Action(Of Dialogos))
        Dim d As New Dialogos
        Dim fallo As ExceptionDispatchInfo = Nothing
        Dim terminado As Boolean = False
        Dim hilo As New Thread(
            Sub()
                Try
                    prueba(d)
                Catch ex As Exception
                    fallo = ExceptionDispatchInfo.Capture(ex)
                Finally
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not x.InvokeRequired).ToArray()
                        f.Close()
                    Next
                End Try
            End Sub)
        hilo.SetApartmentState(ApartmentState.STA)
        Dim vigia As New Thread(
            Sub()
                While Not Volatile.Read(terminado)
                    Try
                        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
                            If Not f.Visible OrElse f.Tag IsNot Nothing Then Continue For
                            If f.GetType().Name = "MessageBoxForm" Then
                                f.Tag = "respondido"
                                Dim campo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                SyncLock d.textos
                                    d.textos.Add(CStr(campo.GetValue(f)))
                                End SyncLock
                                Dim r = d.Respuesta
                                f.BeginInvoke(Sub() f.DialogResult = r)
                            ElseIf f.GetType().FullName = "System.Windows.Forms.CommonDialog+DialogForm" Then
                                ' Mono's OpenFileDialog: the file name box gets the next of Entradas, then Open.
                                f.Tag = "respondido"
                                Dim ruta = If(d.Entradas.Count > 0, d.Entradas.Dequeue(), "")
                                f.BeginInvoke(Sub()
                                                  f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = ruta
                                                  f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                              End Sub)
                            ElseIf f.GetType() Is GetType(Form) AndAlso f.Controls.OfType(Of TextBox)().Any() Then
                                ' VB's InputBox under Mono: a plain form with a label, a text box and OK.
                                f.Tag = "respondido"
                                SyncLock d.textos
                                    d.textos.Add(f.Controls.OfType(Of Label)().First().Text)
                                End SyncLock
                                Dim entrada = If(d.Entradas.Count > 0, d.Entradas.Dequeue(), "")
                                f.BeginInvoke(Sub()
                                                  f.Controls.OfType(Of TextBox)().First().Text = entrada
                                                  f.DialogResult = DialogResult.OK
                                              End Sub)
                            End If
                        Next
                    Catch ex As InvalidOperationException
                    End Try
                    Thread.Sleep(50)
                End While
            End Sub) With {.IsBackground = True}
        vigia.Start()
        hilo.Start()
        hilo.Join()
        Volatile.Write(terminado, True)
        vigia.Join()
        fallo?.Throw()
    End Sub
End Class
