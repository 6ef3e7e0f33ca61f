' The TDS tokens the SQL Server stand-in sends (see ServidorTds.vb).
Imports System.Text
Imports MySqlConnector

Module Fichas
    Private ReadOnly Colacion As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private Function Corta(texto As String) As Byte()
        Dim b = Encoding.Unicode.GetBytes(texto)
        Return New Byte() {CByte(texto.Length)}.Concat(b).ToArray()
    End Function

    Private Function ConLargo(ficha As Byte, cuerpo As List(Of Byte)) As Byte()
        Return New Byte() {ficha, CByte(cuerpo.Count And &HFF), CByte(cuerpo.Count >> 8)}.Concat(cuerpo).ToArray()
    End Function

    ''' <summary>DONE: status, current command 0 and the row count.</summary>
    Public Function Hecho(estado As Integer, filas As Long) As Byte()
        Return New Byte() {&HFD, CByte(estado And &HFF), CByte(estado >> 8), 0, 0}.Concat(BitConverter.GetBytes(filas)).ToArray()
    End Function

    Public Function [Error](numero As Integer, mensaje As String) As Byte()
        Dim c As New List(Of Byte)
        c.AddRange(BitConverter.GetBytes(numero))
        c.Add(1)
        c.Add(16)
        c.AddRange(BitConverter.GetBytes(CUShort(mensaje.Length)))
        c.AddRange(Encoding.Unicode.GetBytes(mensaje))
        c.AddRange(Corta("localhost"))
        c.AddRange(Corta(""))
        c.AddRange(BitConverter.GetBytes(1))
        Return ConLargo(&HAA, c)
    End Function

    Public Function CambioEntorno(tipo As Byte, nuevo As String, viejo As String) As Byte()
        Dim c As New List(Of Byte) From {tipo}
        c.AddRange(Corta(nuevo))
        c.AddRange(Corta(viejo))
        Return ConLargo(&HE3, c)
    End Function

    Public Function CambioColacion() As Byte()
        Dim c As New List(Of Byte) From {7, CByte(Colacion.Length)}
        c.AddRange(Colacion)
        c.Add(0)
        Return ConLargo(&HE3, c)
    End Function

    Public Function Acceso(version As Byte()) As Byte()
        Dim c As New List(Of Byte) From {1}
        c.AddRange(version)
        c.AddRange(Corta("Microsoft SQL Server"))
        c.AddRange({15, 0, 0, 0})
        Return ConLargo(&HAD, c)
    End Function

    Private Enum Clase
        Entero
        Real
        [Decimal]
        Fecha
        Texto
    End Enum

    Private Function ClaseDe(tipo As Type) As Clase
        Select Case Type.GetTypeCode(tipo)
            Case TypeCode.Boolean, TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                Return Clase.Entero
            Case TypeCode.Single, TypeCode.Double
                Return Clase.Real
            Case TypeCode.Decimal
                Return Clase.Decimal
            Case TypeCode.DateTime
                Return Clase.Fecha
            Case Else
                Return Clase.Texto
        End Select
    End Function

    ''' <summary>COLMETADATA: INTN(8), FLTN(8), DECIMALN(38, scale), DATETIMN(8) or NVARCHAR(MAX), all nullable.</summary>
    Public Function Columnas(lector As MySqlDataReader, esquema As ObjectModel.ReadOnlyCollection(Of Data.Common.DbColumn)) As Byte()
        Dim c As New List(Of Byte) From {&H81}
        c.AddRange(BitConverter.GetBytes(CUShort(lector.FieldCount)))
        For i = 0 To lector.FieldCount - 1
            c.AddRange({0, 0, 0, 0, 1, 0})
            Select Case ClaseDe(lector.GetFieldType(i))
                Case Clase.Entero : c.AddRange({&H26, 8})
                Case Clase.Real : c.AddRange({&H6D, 8})
                Case Clase.Decimal : c.AddRange({&H6A, 17, 38, CByte(If(esquema(i).NumericScale, 0))})
                Case Clase.Fecha : c.AddRange({&H6F, 8})
                Case Clase.Texto
                    c.AddRange({&HE7, &HFF, &HFF})
                    c.AddRange(Colacion)
            End Select
            c.AddRange(Corta(lector.GetName(i)))
        Next
        Return c.ToArray()
    End Function

    Public Function Fila(lector As MySqlDataReader, esquema As ObjectModel.ReadOnlyCollection(Of Data.Common.DbColumn)) As Byte()
        Dim c As New List(Of Byte) From {&HD1}
        For i = 0 To lector.FieldCount - 1
            Dim clase = ClaseDe(lector.GetFieldType(i))
            Dim nulo = lector.IsDBNull(i)
            Select Case clase
                Case Clase.Entero
                    If nulo Then c.Add(0) Else c.Add(8) : c.AddRange(BitConverter.GetBytes(Convert.ToInt64(lector.GetValue(i))))
                Case Clase.Real
                    If nulo Then c.Add(0) Else c.Add(8) : c.AddRange(BitConverter.GetBytes(Convert.ToDouble(lector.GetValue(i))))
                Case Clase.Decimal
                    If nulo Then
                        c.Add(0)
                    Else
                        Dim escala = If(esquema(i).NumericScale, 0)
                        Dim valor = Decimal.Round(lector.GetDecimal(i), escala)
                        Dim entero = Decimal.Truncate(Math.Abs(valor) * CDec(Math.Pow(10, escala)))
                        Dim bits = Decimal.GetBits(entero)
                        c.Add(17)
                        c.Add(CByte(If(valor < 0, 0, 1)))
                        For Each parte In {bits(0), bits(1), bits(2), 0}
                            c.AddRange(BitConverter.GetBytes(parte))
                        Next
                    End If
                Case Clase.Fecha
                    If nulo Then
                        c.Add(0)
                    Else
                        Dim f = lector.GetDateTime(i)
                        Dim dias = CInt((f.Date - New Date(1900, 1, 1)).TotalDays)
                        Dim tics = CUInt(Math.Round(f.TimeOfDay.TotalMilliseconds * 0.3))
                        c.Add(8)
                        c.AddRange(BitConverter.GetBytes(dias))
                        c.AddRange(BitConverter.GetBytes(tics))
                    End If
                Case Clase.Texto
                    If nulo Then
                        c.AddRange(BitConverter.GetBytes(ULong.MaxValue))
                    Else
                        Dim valor = lector.GetValue(i)
                        Dim b = Encoding.Unicode.GetBytes(If(TypeOf valor Is Byte(), Encoding.UTF8.GetString(CType(valor, Byte())), Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture)))
                        c.AddRange(BitConverter.GetBytes(CULng(b.Length)))
                        If b.Length > 0 Then
                            c.AddRange(BitConverter.GetBytes(b.Length))
                            c.AddRange(b)
                        End If
                        c.AddRange({0, 0, 0, 0})
                    End If
            End Select
        Next
        Return c.ToArray()
    End Function
End Module
