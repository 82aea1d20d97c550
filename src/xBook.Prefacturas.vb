' Event handlers for a pre-invoice book, all shared functions that take the book and the control
' that raised the event. Most read a key typed in the control or already in the current document,
' query the system database, and copy values from the first returned row into columns of the
' current document. Others pick a receivable through a selection dialog, assign the next document
' number from a configured procedure, or rebuild the detail grid from an estimate. Each handler
' catches its own exceptions and shows the message instead of passing it on.
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Partial Public Class xBook
#Region "[517] ~ EVENTO ~ Duracion del Evento"
    ''' <summary>
    ''' Venta/Viaje: Cambia precio del articulo. 
    ''' </summary>
    Public Shared Function VillBanqEventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean

        ' Order matters: the duration is updated first and the hall rent second, so that the
        ' totals computed last include both changes.
        VillBanqDuracionEvento(Book, sender)
        VillBanqRentaSalon(Book, sender)

        VillBanqTotales(Book, sender)

    End Function
#End Region

#Region "F4 ~ Prefacturas ~ Cuentas del Cliente"
    Public Shared Function ObtenPaisEstadoDePrefactura(ByVal Book As Object, ByVal Sender As Object) As Boolean

        Try
            Dim idClie As String = Sender.Book.Text
            If Not String.IsNullOrEmpty(idClie) AndAlso IsNumeric(idClie) Then
                ' ExecuteScalar returns the first column of the first row, so only one company
                ' state key is used even if SACEmpresa holds several rows.
                Dim estadoSistema As String = CStr(SqlHelper.ExecuteScalar("select ClaveEstado From SACEmpresa", [GLOBAL].CONFIG.SystemConnectionString))
                If Not String.IsNullOrEmpty(estadoSistema) Then
                    ' The state key goes in the third argument and the client id in the fourth; an
                    ' empty state key skips the lookup altogether.
                    Dim tbla As DataTable = SqlHelper.ExecuteDatatable(String.Format("exec spcCliD '' , '', '{0}', {1}", estadoSistema, idClie), [GLOBAL].CONFIG.SystemConnectionString)
                    If tbla IsNot Nothing AndAlso tbla.Rows.Count > 0 Then
                        ' Every column the procedure returns is copied into the document column of
                        ' the same name, trimmed, so adding a column to the procedure result adds
                        ' a value to the document.
                        For Each col As DataColumn In tbla.Columns
                            Book.CurrentDocument.SetColValue(col.ColumnName, tbla.Rows(0).Item(col.ColumnName).ToString.Trim())
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Ocurrió un error al obtener País y Estado del formulario de prefacturas:{0}", ex.Message))
        End Try
    End Function

    Public Shared Function ObtenerCuentasReferenciadas(ByVal Book As Object, ByVal Sender As Object) As Boolean
        ' The result is set to False and never changed, so callers get False whether or not the
        ' accounts were found.
        ObtenerCuentasReferenciadas = False

        Try
            Dim placeMasterID As String = Sender.Book.Text
            If Not String.IsNullOrEmpty(placeMasterID) AndAlso IsNumeric(placeMasterID) Then
                ' The id has passed IsNumeric before it is joined into the query; a non-numeric
                ' value never reaches the database.
                Dim tbla As DataTable = SqlHelper.ExecuteDatatable("SELECT AsentCxCxObten,AsentCxCxPagar FROM EMPR WHERE PlaceMasterID=" & placeMasterID, [GLOBAL].CONFIG.SystemConnectionString)
                If tbla IsNot Nothing AndAlso tbla.Rows.Count > 0 Then
                    Book.CurrentDocument.SetColValue("AsentCxCxObten", tbla.Rows(0).Item("AsentCxCxObten").ToString.Trim())
                    Book.CurrentDocument.SetColValue("AsentCxCxPagar", tbla.Rows(0).Item("AsentCxCxPagar").ToString.Trim())
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Ocurrió un error al obtener las cuentas referenciadas en el dataset de entradas/salidas:{0}", ex.Message))
        End Try
    End Function
    Public Shared Function GetProjectOrderDescription(ByVal Book As Object, ByVal Sender As Object) As Boolean
        GetProjectOrderDescription = False
        Try
            ' An empty or missing text skips everything; text that is not an integer makes CInt
            ' throw, which ends in the error message below.
            If Sender IsNot Nothing AndAlso Sender.Text IsNot Nothing AndAlso Not String.IsNullOrEmpty(Sender.Text.ToString) Then
                Dim idOrder As Integer = CInt(Sender.Text.ToString.Trim)
                If idOrder > 0 Then
                    Dim dtblHead, dtblHeadProy, dtblHeadFase, dtblHeadTarea As DataTable
                    Dim tipoComprobante As String
                    tipoComprobante = Sender.Book.TipoDocEnc
                    If Not String.IsNullOrEmpty(tipoComprobante) Then
                        ' The type is trimmed and upper-cased, so " pocif" matches "POCIF"; any
                        ' type outside the four cases leaves the document untouched.
                        Select Case tipoComprobante.Trim.ToUpper()
                            Case "PORD"
                                dtblHead = SqlHelper.ExecuteDatatable($"execute spPRDSI '{idOrder}'", [GLOBAL].CONFIG.SystemConnectionString)
                                If dtblHead IsNot Nothing AndAlso dtblHead.Rows.Count > 0 Then
                                    Book.CurrentDocument.SetColValue("ProyectID", dtblHead.Rows(0).Item("ProyectID").ToString.Trim)
                                    ' Unlike the other three cases, this one reads the description
                                    ' from DescripcionCto and the project number from
                                    ' ClaveProyecto.
                                    Book.CurrentDocument.SetColValue("ProyectTaskDesc", dtblHead.Rows(0).Item("DescripcionCto").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectNum", dtblHead.Rows(0).Item("ClaveProyecto").ToString.Trim)
                                End If
                            Case "POCI"
                                dtblHeadProy = SqlHelper.ExecuteDatatable($"exec spPOCI '{idOrder}'", [GLOBAL].CONFIG.SystemConnectionString)
                                If dtblHeadProy IsNot Nothing AndAlso dtblHeadProy.Rows.Count > 0 Then
                                    Book.CurrentDocument.SetColValue("ProyectID", dtblHeadProy.Rows(0).Item("ProyectID").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectTaskDesc", dtblHeadProy.Rows(0).Item("ProyectTaskDesc").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectNum", dtblHeadProy.Rows(0).Item("Proyecto").ToString.Trim)
                                End If

                            Case "POCIF"
                                dtblHeadFase = SqlHelper.ExecuteDatatable($"exec spPOCIF '{idOrder}'", [GLOBAL].CONFIG.SystemConnectionString)
                                If dtblHeadFase IsNot Nothing AndAlso dtblHeadFase.Rows.Count > 0 Then
                                    Book.CurrentDocument.SetColValue("ProyectID", dtblHeadFase.Rows(0).Item("ProyectID").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectTaskDesc", dtblHeadFase.Rows(0).Item("ProyectTaskDesc").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectNum", dtblHeadFase.Rows(0).Item("Proyecto").ToString.Trim)
                                End If
                            Case "POCIT"
                                dtblHeadTarea = SqlHelper.ExecuteDatatable($"exec spPNTarea '{idOrder}'", [GLOBAL].CONFIG.SystemConnectionString)
                                If dtblHeadTarea IsNot Nothing AndAlso dtblHeadTarea.Rows.Count > 0 Then
                                    Book.CurrentDocument.SetColValue("ProyectID", dtblHeadTarea.Rows(0).Item("ProyectID").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectTaskDesc", dtblHeadTarea.Rows(0).Item("ProyectTaskDesc").ToString.Trim)
                                    Book.CurrentDocument.SetColValue("ProyectNum", dtblHeadTarea.Rows(0).Item("Proyecto").ToString.Trim)
                                End If
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Ocurrió un error al obtener la Descripción de la Asignala desde la pre-factura: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Lists the client's receivables that have a payment due date and writes the chosen one into
    ''' the document.
    ''' </summary>
    Public Shared Function cxcObtenerFacturasDelCliente(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            ' With controls per row the handler does nothing and returns False.
            If Book.ControlsPerRow > 0 Then
                ' Nothing is queried when the book shows controls per row.
                Return False
            Else
                Dim dtFacturas As DataTable
                Dim idCliente As String = String.Empty
                If Book.Book.CurrentDocument IsNot Nothing Then
                    ' The client id is read from the Parte1 column of the inner book's current
                    ' document; without a current document it stays empty and the user is asked to
                    ' select a client.
                    idCliente = Book.Book.CurrentDocument.GetColValue("Parte1").ToString.Trim
                End If
                If Not String.IsNullOrEmpty(idCliente) AndAlso IsNumeric(idCliente) Then
                    dtFacturas = SqlHelper.ExecuteDatatable("Execute spCxC '" & idCliente & "';" & "exec spCxCCId 0, '', '', '', '~',,'" & "'", [GLOBAL].CONFIG.SystemConnectionString)
                    Dim dtblResult As DataTable
                    ' Clone copies only the schema, so the result table starts empty and is filled
                    ' only with the filtered rows below.
                    dtblResult = dtFacturas.Clone
                    ' Rows with no due date are dropped and the rest are sorted ascending by it;
                    ' with three rows of which one has no date, two rows are offered, earliest
                    ' first.
                    Dim rowsSelected As DataRow() = dtFacturas.Select("FechaLimPago IS NOT NULL", "FechaLimPago")
                    If rowsSelected IsNot Nothing AndAlso rowsSelected.Count > 0 Then
                        For Each rw As DataRow In rowsSelected
                            dtblResult.ImportRow(rw)
                        Next
                    End If

                    ' Each column name is paired with the caption shown for it, and the due date
                    ' column is captioned "Estado"; a cancelled selection yields Nothing and
                    ' leaves the document unchanged.
                    Dim selRow As DataRow = Funciones.ayudaF4x__CxC(dtblResult, String.Empty, "~", True, dtblResult.Columns("FechaLimPago").ColumnName, "Estado", dtblResult.Columns("Cliente").ColumnName, "Cliente", dtblResult.Columns("NumFact").ColumnName, "Factura", dtblResult.Columns("Serie").ColumnName, "Serie", dtblResult.Columns("NumCta").ColumnName, "Cuenta", String.Empty, String.Empty)
                    If selRow IsNot Nothing Then
                        ' The due date of the chosen row goes into SCructRecibido, next to its
                        ' description.
                        Book.Book.CurrentDocument.SetColValue("SCructRecibido", selRow("FechaLimPago").ToString.Trim)
                        Book.Book.CurrentDocument.SetColValue("SCructureDesc", selRow("SCructureDesc").ToString.Trim)
                    End If
                Else
                    MessageBox.Show("Selecciona el cliente en el que está la factura", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"Ocurrió un error al obtener las cuentas por cobrar del cliente: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Fills the document number only when it is empty, so a document that already has one keeps
    ''' it.
    ''' </summary>
    Private Shared Function AssignNextDocumentNumber(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try

            If Sender Is Nothing OrElse Sender.Book.NumDoc Is Nothing OrElse String.IsNullOrEmpty(Sender.Book.NumDoc.ToString) Then
                ' The name of the numbering procedure is read from the DatosAdicionales field of
                ' the company row classified as 60, with surrounding spaces trimmed by the query.
                Dim EmprStrSql As String = Convert.ToString(SqlHelper.ExecuteScalar("select rtrim(ltrim(DatosAdicionales)) from empr where ClasifEmpr=60", [GLOBAL].CONFIG.SystemConnectionString))
                If Not String.IsNullOrEmpty(EmprStrSql) Then
                    Dim dtblEstima As DataTable = SqlHelper.ExecuteDatatable("execute " & EmprStrSql & " 0,'ESTCCD'" & "exec spEstimaInfo '~'", [GLOBAL].CONFIG.SystemConnectionString)
                    If dtblEstima IsNot Nothing AndAlso dtblEstima.Rows.Count > 0 Then
                        Dim strNumDocS As String = dtblEstima.Rows(0)("NumDoc").ToString.Trim
                        ' The first row's NumDoc becomes the document number, and the counter is
                        ' then stored as that value plus one; a NumDoc of "41" assigns 41 and
                        ' sends '42'. A non-numeric NumDoc makes CDbl throw after the number is
                        ' already assigned.
                        Sender.Book.NumDoc = strNumDocS
                        SqlHelper.ExecuteNonQuery("execute SPDocConsecDet " & EmprStrSql & ",'" & CStr(CDbl(strNumDocS) + 1) & "',3;" & "exec spEstimaSAI '~'", [GLOBAL].CONFIG.SystemConnectionString)
                    Else : MsgBox("No hay detalle en la estimación origen", MsgBoxStyle.OkOnly)
                    End If
                Else : MsgBox("Configure en Empresas SubTypos: 60	ESTIMACION " & "Clasif. subgrupo 1:= 60	ESTIMADO" & "(en el campo Datos adicionales)", MsgBoxStyle.OkOnly)
                End If
            End If

            ' True is returned even when one of the configuration messages was shown; only an
            ' exception leaves the result at False.
            Return True
        Catch ex As Exception
            MessageBox.Show("Ocurrió un error al obtener las Estimaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the detail grid with the lines of the estimate whose number is in NumEstProy, after
    ''' the user confirms.
    ''' </summary>
    Private Shared Function LoadDocumentDetailGrid(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Dim Grid As System.Windows.Forms.DataGridView
        Dim Datos As DataTable
        Dim Docto As CoreFoundation.eBook.BusinessLayer.CLS_Book_Document
        Dim ContDetalle As CoreFoundation.eBook.BusinessLayer.CLS_Book_Document
        Dim Detalle As DataRow
        Dim NumEstimaOrigen As String
        Dim DtContDetalle As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
        Grid = Book.MyDataGrid
        Try

            ' Document 1 of the ESTCC book is loaded only to read its TipoSub, which narrows the
            ' estimate header query.
            Docto = New CLS_Book_Document((New CLS_Book).GetBook("ESTCC"))
            Docto.SetNumDocto(1)

            NumEstimaOrigen = Book.CurrentDocument.GetColValue("NumEstProy").ToString.Trim
            ' A blank or non-numeric estimate number skips the import and still returns True.
            If NumEstimaOrigen.Trim <> String.Empty AndAlso IsNumeric(NumEstimaOrigen) Then



                Dim HeaderEstima As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset
                ' Answering No leaves the grid as it is and also returns True.
                If MsgBox(String.Format("Se importarán los nuevos datos de la estimación: {0}", NumEstimaOrigen.Trim), vbYesNo) = vbYes Then
                    HeaderEstima = New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("ESTC", String.Format("SELECT * FROM PRD_EstimacionC WHERE {0} = {1} and {2} = {3} ", "NumEst", NumEstimaOrigen, "tiposub", Docto.dtEnc.Rows(0).Item("TipoSub")))
                    ContDetalle = New CLS_Book_Document((New CLS_Book).GetBook("ESTC"))
                    ' An estimate with no matching header row makes Rows(0) throw, which ends in
                    ' the error message before the grid is cleared.
                    ContDetalle.SetNumDocto(CInt(HeaderEstima.HeaderTable.Rows(0).Item("NumDoc")))

                    Datos = Grid.DataSource
                    ' se borra el grid anterior
                    Dim drDet() As DataRow = Datos.Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
                    If Not drDet Is Nothing AndAlso drDet.Length > 0 Then
                        For i As Integer = 0 To drDet.Length - 1
                            drDet(i).Delete()
                        Next
                    End If

                    ' One grid row is added for each detail line of the estimate document, in the
                    ' order of its detail table.
                    For Each Detalle In ContDetalle.dtDet.Rows
                        Dim Nuevo As DataRow
                        Nuevo = Datos.NewRow

                        Nuevo.Item("ApuntadorE") = Detalle("A1")
                        Nuevo.Item("NumEst") = Detalle("A3")
                        Nuevo.Item("ProyectNum") = Detalle("ProyectNum")


                        ' The concept is looked up by the same A3 value stored in NumEst; a
                        ' missing concept makes Rows(0) throw and stops the import part way, with
                        ' the old rows already deleted.
                        DtContDetalle = New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("CONC", String.Format("SELECT * FROM INVConcepto WHERE {0} = {1} ", "ConceptoID", Detalle("A3")))
                        Nuevo.Item("Cant") = DtContDetalle.HeaderTable.Rows(0).Item("ConceptoID")

                        Dim CantBase As Double = 0
                        If DtContDetalle.HeaderTable.Rows(0).Item("ConceptoID") > 0 Then
                            ' PrecioBase is divided by the value placed in Cant and rounded to
                            ' five decimals with the default banker's rounding; a PrecioBase of
                            ' 100 and a value of 3 give 33.33333, and a value of zero or less
                            ' leaves 0.
                            CantBase = Math.Round(DtContDetalle.HeaderTable.Rows(0).Item("PrecioBase") / (DtContDetalle.HeaderTable.Rows(0).Item("ConceptoID")), 5)
                        End If
                        Nuevo.Item("PrecioBase") = CantBase

                        Datos.Rows.Add(Nuevo)
                    Next
                End If
            End If

            Return True
        Catch ex As Exception
            MsgBox(String.Format("Se produjo un error al importar la estimación:" & vbLf & "{0}", ex.Message), MsgBoxStyle.OkOnly)
        End Try
    End Function
#End Region


End Class
