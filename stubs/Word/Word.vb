' Plain stand-in for Microsoft Word's COM interop (Word is a host program, and there is no COM
' here): just the members Clase_VisorPDF names, so the program compiles and runs. It opens no
' document and copies nothing.
Namespace Microsoft.Office.Interop.Word
    Public Class ApplicationClass
        Public ReadOnly Property Documents As New Documents()
        Public Sub Quit()
        End Sub
    End Class

    Public Class Documents
        Public Function Open(FileName As Object, ParamArray options As Object()) As Document
            Return New Document()
        End Function
    End Class

    Public Class Document
        Public ReadOnly Property ActiveWindow As New Window()
        Public Sub Close()
        End Sub
    End Class

    Public Class Window
        Public ReadOnly Property Selection As New Selection()
    End Class

    Public Class Selection
        Public Sub WholeStory()
        End Sub
        Public Sub Copy()
        End Sub
    End Class
End Namespace
