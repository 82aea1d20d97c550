Partial Public Class xBook

#Region "EVENTO ~ Duracion, renta del salon y totales"

    ''' <summary>
    ''' Renta del salon: los dias del evento (que DuracionEvento deja en "Resultado") por la tarifa
    ''' diaria ("Tarifa"), escrita en "Renta".
    ''' </summary>
    Private Shared Function RentaSalon(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            CalcularRenta(CamposEtiquetados(Book), "Resultado", "Tarifa", "Renta")
            Return True
        Catch ex As Exception
            MessageBox.Show("Ocurrio un error en RentaSalon, " + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Totales: suma los importes de la forma ("Renta" y "Extra") en "Total". Corre al final, para
    ''' ver lo que la duracion y la renta acaban de escribir.
    ''' </summary>
    Private Shared Function Totales(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            CalcularTotal(CamposEtiquetados(Book), {"Renta", "Extra"}, "Total")
            Return True
        Catch ex As Exception
            MessageBox.Show("Ocurrio un error en Totales, " + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Duracion, renta y totales del evento para el libro de hojas (Mibevan): TecmDuracionEvento
    ''' deja los dias en "DiasEvento"; la renta es dias por "TarifaEvento" en "RentaEvento", y el
    ''' total suma "RentaEvento" y "ExtraEvento" en "TotalEvento".
    ''' </summary>
    Private Shared Function TecmEventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        If Not TecmDuracionEvento(Book, sender) Then Return False
        Try
            Dim campos As New Dictionary(Of String, Object)
            If Book IsNot Nothing Then
                For Each HJ As Object In Book.Workbook.Sheets
                    For Each oCtrl As Object In HJ.Controls
                        If oCtrl.GetType.BaseType.Name.ToString.Trim = "LorvavexNumericBox" Then
                            campos(oCtrl.dataBinding.metadata.dataSource.name) = oCtrl.Binding
                        End If
                    Next
                Next
            End If
            CalcularRenta(campos, "DiasEvento", "TarifaEvento", "RentaEvento")
            CalcularTotal(campos, {"RentaEvento", "ExtraEvento"}, "TotalEvento")
            Return True
        Catch ex As Exception
            MessageBox.Show("Datos de Evento Mibevan: " + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>La misma cadena duracion, renta y totales para la forma de banquetes CamBanq.</summary>
    Private Shared Function CamBanqEventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return EventoDuracPrecio(Book, sender)
    End Function

    Private Shared Function VillBanqDuracionEvento(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return DuracionEvento(Book, sender)
    End Function

    Private Shared Function VillBanqRentaSalon(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return RentaSalon(Book, sender)
    End Function

    Private Shared Function VillBanqTotales(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return Totales(Book, sender)
    End Function

    ''' <summary>
    ''' Los campos (Field) de los controles ControlTag de todas las colecciones del libro, por su
    ''' nombre (PositiveNames). Si un nombre se repite, gana el ultimo, como en DuracionEvento.
    ''' </summary>
    Private Shared Function CamposEtiquetados(ByVal Book As Object) As Dictionary(Of String, Object)
        Dim campos As New Dictionary(Of String, Object)
        If Book IsNot Nothing Then
            For Each coleccion As Object In Book.Collections.Values
                For Each control As Object In coleccion.Controls
                    If control.GetType.BaseType.Name.ToString.Trim = "ControlTag" Then
                        campos(control.Tag.Config.Properties.PositiveNames) = control.Field
                    End If
                Next
            Next
        End If
        Return campos
    End Function

    ''' <summary>Renta = dias por tarifa. Sin alguno de los tres campos no se escribe nada.</summary>
    Private Shared Sub CalcularRenta(ByVal campos As Dictionary(Of String, Object), ByVal dias As String, ByVal tarifa As String, ByVal renta As String)
        If campos.ContainsKey(dias) AndAlso campos.ContainsKey(tarifa) AndAlso campos.ContainsKey(renta) Then
            campos(renta).Value = Convert.ToDecimal(campos(dias).Value) * Convert.ToDecimal(campos(tarifa).Value)
        End If
    End Sub

    ''' <summary>Total = suma de los importes presentes; sin campo de total no se escribe nada.</summary>
    Private Shared Sub CalcularTotal(ByVal campos As Dictionary(Of String, Object), ByVal importes As String(), ByVal total As String)
        If campos.ContainsKey(total) Then
            Dim suma As Decimal = 0
            For Each importe As String In importes
                If campos.ContainsKey(importe) Then suma += Convert.ToDecimal(campos(importe).Value)
            Next
            campos(total).Value = suma
        End If
    End Sub

#End Region

    ''' <summary>
    ''' PRUEBA: obtiene la fecha actual y la deja en el campo que lanzo la validacion; la edicion
    ''' pasa.
    ''' </summary>
    Private Shared Function PRUEBA_ObtenerFecha(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            sender.Field.Value = Date.Today
            Return True
        Catch ex As Exception
            MessageBox.Show("Ocurrio un error en PRUEBA_ObtenerFecha, " + ex.Message)
            Return False
        End Try
    End Function

End Class
