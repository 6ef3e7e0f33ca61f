''' <summary>
''' Holds one customer invoice line as text fields, together with the source file name and row it
''' came from, and builds a pipe-separated identity key and a readable summary from them.
''' </summary>
Public Class DatosFacturaCliente
    Public Property number As String
    Public Property partner_id As String
    Public Property partner_cif As String
    Public Property journal_id As String
    Public Property msa_estado As String
    Public Property date_invoice As String
    Public Property date_due As String
    Public Property msa_ejercicio As String
    Public Property msa_periodo As String
    Public Property msa_mes_realizado As String
    Public Property commercial_partner_id As String
    Public Property reference_type As String
    Public Property account_id As String
    Public Property currency_id As String
    Public Property company_id As String
    Public Property x_numero_interno_crm As String
    Public Property x_msa_delegacion_coste As String
    Public Property msa_cn_coste As String
    Public Property name As String
    Public Property account_analytic_id As String
    Public Property uom_id As String
    Public Property price_unit As String
    Public Property quantity As String
    Public Property file_name As String
    Public Property row_file As String
    ''' <summary>
    ''' The key joins file, row, CIF, invoice date and unit price with "|", so two lines from the
    ''' same file row with equal CIF, date and price give the same key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String
        Get
            ' Every field is a String, so the yyyyMMdd and F2 specifiers do not reformat anything;
            ' each value is inserted as stored, and Nothing becomes empty text.
            Return $"{file_name}|{row_file}|{partner_cif}|{date_invoice:yyyyMMdd}|{price_unit:F2}"
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Shows the row, file, CIF, date, description, quantity and price, with the same
        ' unformatted-string behaviour as the key.
        Return $"[Fila {row_file} | Fichero: {file_name} | CIF: {partner_cif} | Fecha: {date_invoice:dd/MM/yyyy} | Descripción: {name} | Cantidad: {quantity} | Precio: {price_unit:F2}]"
    End Function
End Class
