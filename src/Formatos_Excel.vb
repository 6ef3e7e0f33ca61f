' Reads the "Facturas" sheet of a workbook into one Hashtable per data row, keyed by the row-1
' headers, and tags each row with a "destino" of "sage" or "ubycuo". Consecutive rows sharing a
' "Ref" value form a run: all but the last go to "sage", the last goes to "ubycuo" and gets the
' run's order numbers joined by dashes. A separate helper turns a 1-based column number into its
' column letters.
Imports ClosedXML.Excel

Public Class Formatos_Excel

    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList
    Public Sub New(permisos As ArrayList, _auth_id As String)
        Me._auth_id = _auth_id
        _permisos = permisos
    End Sub

    Public Function leer_excel(fichero As String) As List(Of Hashtable)

        Dim ticketsExcel As New List(Of Hashtable)
        Using workbook = New XLWorkbook(fichero)
            Dim worksheet = workbook.Worksheet("Facturas")
            Dim lastRow As Integer = worksheet.LastRowUsed.RowNumber()
            Dim lastColumn As Integer = worksheet.LastColumnUsed.ColumnNumber()

            Dim columnaPedido As Integer = 0
            Dim columnaRef As Integer = 0

            ' Headers are compared exactly after trimming; if a header appears twice, the
            ' rightmost column is the one kept.
            For columnCount = 1 To lastColumn
                Dim cellActual As String = worksheet.Cell(1, columnCount).GetString().Trim()

                If cellActual = "Nº Pedido cliente" Then
                    columnaPedido = columnCount
                ElseIf cellActual = "Ref" Then
                    columnaRef = columnCount
                End If
            Next

            Dim lineaAcumulada As String = ""

            For rowCount = 2 To lastRow
                Dim nPedido = worksheet.Cell(rowCount, columnaPedido).GetString().Trim()
                Dim comprobarUbycuo As New Hashtable
                ' Past the last used row the next cell reads as empty, so the final row closes its
                ' run unless its own Ref is empty too.
                Dim esUltimaFilaPedido = worksheet.Cell(rowCount, columnaRef).GetString() <> worksheet.Cell(rowCount + 1, columnaRef).GetString()

                For columnCount = 1 To lastColumn

                    Dim encabezadoActual = worksheet.Cell(1, columnCount).GetString()
                    Dim cellActual As String
                    If columnCount = columnaPedido Then
                        If lineaAcumulada <> "" Then
                            cellActual = lineaAcumulada & nPedido
                        Else
                            cellActual = nPedido
                        End If

                    Else
                        cellActual = worksheet.Cell(rowCount, columnCount).GetString().Trim()
                    End If
                    ' Hashtable.Add throws on an existing key, so repeated headers, or a header
                    ' named "destino", make the read fail.
                    comprobarUbycuo.Add(encabezadoActual, cellActual)
                Next
                If esUltimaFilaPedido Then
                    comprobarUbycuo.Add("destino", "ubycuo")
                    ticketsExcel.Add(comprobarUbycuo)
                    ' Cleared only here, so order numbers never carry over into the next run.
                    lineaAcumulada = ""
                Else
                    comprobarUbycuo.Add("destino", "sage")
                    ticketsExcel.Add(comprobarUbycuo)
                    ' This builds in sheet order with a trailing dash. For order numbers A, B, C,
                    ' the last row's value becomes "A-B-C".
                    lineaAcumulada = lineaAcumulada & nPedido & "-"
                End If

            Next
        End Using
        Return ticketsExcel
    End Function

    ''' <summary>
    ''' For 28: (27 Mod 26)+65 gives "B" and Int(27/26) leaves 1, which then gives "A", so the
    ''' result is "AB"; zero or negative input returns "".
    ''' </summary>
    Public Function ConvertToLetter(ByVal iCol As Long) As String
        Dim iAlpha As Long
        ConvertToLetter = ""
        Do While iCol > 0
            iAlpha = CLng(Int((iCol - 1) / 26))
            ConvertToLetter = Chr(CInt((iCol - 1) Mod 26 + 65)) & ConvertToLetter
            iCol = iAlpha
        Loop
    End Function

End Class
