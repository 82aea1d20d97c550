Partial Public Class xBook

#Region "EVENTO ~ Duracion, renta del salon y totales"

    ''' <summary>
    ''' Renta del salon: los dias del evento (que DuracionEvento deja en "Resultado") por la tarifa
    ''' diaria ("Tarifa"), escrita en "Renta".
    ''' </summary>
    Private Shared Function RentaSalon(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            Dim controles As Dictionary(Of String, Object) = ControlesEtiquetados(Book)
            ' Without the days, the rate or the rent control nothing is written.
            If controles.ContainsKey("Resultado") AndAlso controles.ContainsKey("Tarifa") AndAlso controles.ContainsKey("Renta") Then
                controles("Renta").Field.Value = Convert.ToDecimal(controles("Resultado").Field.Value) * Convert.ToDecimal(controles("Tarifa").Field.Value)
            End If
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
            Dim controles As Dictionary(Of String, Object) = ControlesEtiquetados(Book)
            If controles.ContainsKey("Total") Then
                Dim total As Decimal = 0
                For Each importe As String In {"Renta", "Extra"}
                    If controles.ContainsKey(importe) Then total += Convert.ToDecimal(controles(importe).Field.Value)
                Next
                controles("Total").Field.Value = total
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Ocurrio un error en Totales, " + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Los controles ControlTag de todas las colecciones del libro, por su nombre
    ''' (PositiveNames). Si un nombre se repite, gana el ultimo, como en DuracionEvento.
    ''' </summary>
    Private Shared Function ControlesEtiquetados(ByVal Book As Object) As Dictionary(Of String, Object)
        Dim controles As New Dictionary(Of String, Object)
        If Book IsNot Nothing Then
            For Each coleccion As Object In Book.Collections.Values
                For Each control As Object In coleccion.Controls
                    If control.GetType.BaseType.Name.ToString.Trim = "ControlTag" Then
                        controles(control.Tag.Config.Properties.PositiveNames) = control
                    End If
                Next
            Next
        End If
        Return controles
    End Function

    ''' <summary>
    ''' Duracion, renta y totales del evento para el libro de hojas (Mibevan): TecmDuracionEvento
    ''' deja los dias en "DiasEvento"; la renta es dias por "TarifaEvento" en "RentaEvento", y el
    ''' total suma "RentaEvento" y "ExtraEvento" en "TotalEvento".
    ''' </summary>
    Private Shared Function TecmEventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        If Not TecmDuracionEvento(Book, sender) Then Return False
        Try
            Dim controles As New Dictionary(Of String, Object)
            If Book IsNot Nothing Then
                For Each HJ As Object In Book.Workbook.Sheets
                    For Each oCtrl As Object In HJ.Controls
                        If oCtrl.GetType.BaseType.Name.ToString.Trim = "LorvavexNumericBox" Then
                            controles(oCtrl.dataBinding.metadata.dataSource.name) = oCtrl
                        End If
                    Next
                Next
            End If
            If controles.ContainsKey("DiasEvento") AndAlso controles.ContainsKey("TarifaEvento") AndAlso controles.ContainsKey("RentaEvento") Then
                controles("RentaEvento").Binding.Value = Convert.ToDecimal(controles("DiasEvento").Binding.Value) * Convert.ToDecimal(controles("TarifaEvento").Binding.Value)
            End If
            If controles.ContainsKey("TotalEvento") Then
                Dim total As Decimal = 0
                For Each importe As String In {"RentaEvento", "ExtraEvento"}
                    If controles.ContainsKey(importe) Then total += Convert.ToDecimal(controles(importe).Binding.Value)
                Next
                controles("TotalEvento").Binding.Value = total
            End If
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
