#Region "Imports"

Imports System.ServiceModel
Imports System.Data.SqlClient

Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes

#End Region

Partial Public Class xBook

#Region " Property Page Events "
    ''' <summary>
    ''' Decides whether the current user may go on with the record shown in ClientForm. A zero or
    ''' missing record id compares the user with one fixed looked-up name. A saved record compares
    ''' the user with the owner read from the database. When they differ, the user is asked Yes/No,
    ''' and only a Yes can allow it. ClaveControl is not read.
    ''' </summary>
    Private Shared Function CheckOwnerOverride(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Starts as False. If the owner query returns nothing or no rows, no branch assigns it, so
        ' the call answers False.
        Dim allowed As Boolean
        Dim owners As New DataTable
        Dim recordId As Object
        Dim recordNumber As Integer
        ' Reads a value through two late-bound property gets, the second taking an argument. If
        ' that value is Nothing, ToString throws, and no Try here catches it.
        Dim currentUser As String = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53282030)).ToString().Trim()
        recordId = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53338026))
        recordNumber = 0
        ' Nothing is treated the same as id 0. Any other value must parse as an integer, or
        ' Integer.Parse throws out of this function. For example, "17" gives 17, and "A1" throws.
        If recordId Is Nothing Then
            recordNumber = 0
        Else
            recordNumber = Integer.Parse(recordId.ToString)
        End If
        ' Id 0 is the new-record path, where no owner exists yet to query.
        If recordNumber = 0 Then
            ' A user equal to this looked-up name is allowed without a prompt. Every other user
            ' goes to the Yes/No question.
            If currentUser <> StringLookup.dc(-53282342) Then
                If MsgBox(String.Format(StringLookup.dc(-53338017)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' Level 1 users are allowed at once after answering Yes. All other levels
                    ' still have to pass CanOverrideLimit.
                    If CType(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then 'Solo para Usuarios (no adm)
                        allowed = CanOverrideLimit(ClientForm)
                    Else
                        allowed = True
                    End If
                Else
                    allowed = False
                End If
            Else
                allowed = True
            End If
        Else
            ' The raw recordId goes into the formatted query text, not the parsed recordNumber.
            owners = SqlHelper.ExecuteDatatable(String.Format(StringLookup.dc(-53337925), recordId), CONFIG.SystemConnectionString)
            If owners IsNot Nothing AndAlso owners.Rows.Count > 0 Then
                ' A DBNull owner, or an owner equal to the current user, allows the record without
                ' a prompt. Only a different, non-null owner triggers the question.
                If Not IsDBNull(owners.Rows(0).Item(0)) AndAlso owners.Rows(0).Item(0).ToString() <> currentUser Then
                    If MsgBox(String.Format(StringLookup.dc(-53338017)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        If CType(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then 'Solo para Usuarios (no adm)
                            allowed = CanOverrideLimit(ClientForm)
                        Else
                            allowed = True
                        End If
                    Else
                        allowed = False
                    End If
                Else
                    allowed = True
                End If
            End If
        End If
        Return allowed
    End Function

    'Valida la Siguiente factura
    Private Shared Function ValidateDocumentNumbering(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Holds the first count query's result, and is then overwritten by the second query's
        ' result.
        Dim documentCount As Integer
        Dim result As Boolean = True
        Dim bookDocument As CoreFoundation.eBook.BusinessLayer.CLS_Book_Document
        Dim formatId As String
        Dim series As String
        Try
            ' Loads a book by a looked-up name and positions it on document 1. Its dtEnc row 0
            ' supplies both numbers compared below. If dtEnc has no rows, the Catch returns False.
            bookDocument = New CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(New CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook(StringLookup.dc(-53281204)))
            bookDocument.SetNumDocto(1)
            formatId = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53323104)).ToString().Trim() 'Formato
            series = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53337821)).ToString().Trim() 'Serie
            Dim nextNumber As Integer

            ' This read is replaced by the next line before it is used, but it still runs. A value
            ' that CInt cannot convert ends in the Catch.
            nextNumber = CInt(CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322898)).ToString().Trim())
            nextNumber = CInt(CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString().Trim()) 'Siguiente

            ' An empty or blank column counts as 0. Otherwise the text is converted to Integer.
            ' For example, "" gives 0 and "42" gives 42.
            Dim lastNumber As Integer = CType(IIf(bookDocument.dtEnc.Rows(0).Item(StringLookup.dc(-53281179)).ToString().Trim() = String.Empty, 0, bookDocument.dtEnc.Rows(0).Item(StringLookup.dc(-53281179)).ToString), Integer)
            ' The database is checked only when the form's number equals one of the two header
            ' values. With Or, both sides are evaluated. On any other number, result stays True
            ' and no query runs.
            If nextNumber = bookDocument.dtEnc.Rows(0).Item(StringLookup.dc(-53281162)) Or nextNumber = lastNumber Then
                ' Single quotes in format and series are doubled before they go into the SQL text.
                ' For example, O'B becomes O''B.
                documentCount = CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53336285), formatId.Replace("'", "''"), series.Replace("'", "''")), CONFIG.SystemConnectionString))
                ' A count of zero passes without looking at the form.
                If documentCount = 0 Then
                    result = True
                Else
                    documentCount = CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53336160), formatId.Replace("'", "''"), series.Replace("'", "''")), CONFIG.SystemConnectionString))
                    Dim formNumber As Integer
                    ' When the nested form value is empty, formNumber keeps its default 0. It then
                    ' matches only a database value of 0.
                    If CallByName(CallByName(CallByName(ClientForm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get) <> String.Empty Then
                        formNumber = Convert.ToInt32(CallByName(CallByName(CallByName(ClientForm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
                    End If
                    ' Passes only when the form's number equals the second scalar. Otherwise the
                    ' series and format are shown in a message and the edit is refused.
                    If formNumber = documentCount Then
                        result = True
                    Else
                        MsgBox(String.Format(StringLookup.dc(-53336541), series, formatId), MsgBoxStyle.OkOnly)
                        result = False
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any exception along the way, including a DBNull scalar given to CInt, shows its
            ' message and returns False.
            MsgBox(String.Format(StringLookup.dc(-53336454), ex.Message), MsgBoxStyle.OkOnly)
            result = False
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Valida la SerieFolio que se va u timbrar
    ''' </summary>
    Private Shared Function ValidateSeriesNumber(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Holds the first count and is then replaced by the second scalar, which is compared with
        ' the form.
        Dim documentNumber As Integer
        Dim result As Boolean = True
        Dim books As New DataTable
        Dim ebookDatabase As String = String.Empty
        Dim formatId As String
        Dim formNumber As Integer


        Try
            'Formato
            formatId = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53291879)).ToString().Trim()

            'Obtiene primer EBOOK para libro
            books = SqlHelper.ExecuteDatatable(StringLookup.dc(-53282334), CONFIG.SystemConnectionString)
            ' With no rows, or a blank first value, ebookDatabase stays empty, and that empty text
            ' is still formatted into the next query.
            If books IsNot Nothing AndAlso books.Rows.Count > 0 Then
                If books.Rows(0).Item(StringLookup.dc(-53282644)).ToString().Trim() <> String.Empty Then
                    ebookDatabase = books.Rows(0).Item(StringLookup.dc(-53282644)).ToString().Trim
                End If
            End If
            ' Both queries take the database name and the format with quotes doubled, in that
            ' order of arguments.
            documentNumber = CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53336397), ebookDatabase, formatId.Replace("'", "''")), CONFIG.SystemConnectionString))

            ' Zero passes at once. A nonzero value leads to the second query and the comparison
            ' with the form's number.
            If documentNumber = 0 Then
                result = True
            Else
                documentNumber = CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53336812), ebookDatabase, formatId.Replace("'", "''")), CONFIG.SystemConnectionString))
                ' An empty form value leaves formNumber at 0.
                If CallByName(CallByName(CallByName(ClientForm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get) <> String.Empty Then
                    formNumber = Convert.ToInt32(CallByName(CallByName(CallByName(ClientForm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
                End If
                If formNumber = documentNumber Then
                    result = True
                Else
                    ' The refusal message is formatted with the format id only.
                    MsgBox(String.Format(StringLookup.dc(-53336725), formatId), MsgBoxStyle.OkOnly)
                    result = False
                End If
            End If

        Catch ex As Exception
            ' Every failure, such as an unreachable server, becomes a message and False.
            MsgBox(String.Format(StringLookup.dc(-53336678), ex.Message), MsgBoxStyle.OkOnly)
            result = False
        End Try

        Return result

    End Function


    ''' <summary>
    ''' Valida la SerieFolio que se va u timbrar
    ''' </summary>
    Private Shared Function ResetBlockedState(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Stays True on every path, including the Catch, which shows a message but does not change
        ' it.
        Dim result As Boolean = True
        Dim books As New DataTable
        Dim ebookDatabase As String = String.Empty

        ' Resolves the book database the same way as ValidateSeriesNumber before running its own
        ' query.
        Try
            ' Formato
            Dim formatId As String = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53285002)).ToString().Trim()
            'Obtiene primer EBOOK para libro
            books = SqlHelper.ExecuteDatatable(StringLookup.dc(-53282334), CONFIG.SystemConnectionString)
            If books IsNot Nothing AndAlso books.Rows.Count > 0 Then
                If books.Rows(0).Item(StringLookup.dc(-53282644)).ToString().Trim() <> String.Empty Then
                    ebookDatabase = books.Rows(0).Item(StringLookup.dc(-53282644)).ToString().Trim
                End If
            End If
            ' A zero scalar leaves the form untouched.
            If CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53336620), ebookDatabase, formatId.Replace("'", "''")), CONFIG.SystemConnectionString)) = 0 Then
                result = True
            Else
                ' When the scalar is nonzero, calls a method on the same form object. It passes
                ' the same looked-up field name that was read above, together with True.
                CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53285002), True)
                result = True
            End If
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53337051), ex.Message), MsgBoxStyle.OkOnly)
        End Try
        Return result
    End Function

#End Region

#Region "Documentos"

    ''' <summary>
    ''' Valida el Manejo de IDAlmacen en Facturas
    ''' </summary>
    Public Shared Function eFact_ValidaIDAlmacen(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Returns True unless an exception occurs. A failure gives False without any message.
        Dim result As Boolean = True
        Dim ebookDatabase As String
        Try
            ebookDatabase = String.Empty
            Dim project As CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo
            Dim projects As List(Of CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo) = New CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().DeserializeProjects
            ' Each project whose Id text equals the form value triggers the call on the form, so
            ' two matches would call it twice, the second time with the later database. If nothing
            ' matches, nothing is called.
            For Each project In projects
                ' The form value is read again for every project in the list.
                If project.Id.ToString = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53336994)).ToString().Trim() Then
                    ebookDatabase = project.EbookDatabase
                    CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53336978), ebookDatabase)
                End If
            Next

            result = True

        Catch ex As Exception

            result = False

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Valida la SerieFolio que se va u timbrar de Facturas
    ''' </summary>
    Public Shared Function eFact_ValidaSerieFacturas(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        ' Follows the same two-query check as ValidateSeriesNumber. It uses the series instead of
        ' the format and a different list of books.
        Dim documentNumber As Integer
        Dim result As Boolean = True
        Dim books As DataTable
        Dim ebookDatabase As String
        Dim series As String
        Dim formNumber As Integer
        Try
            ebookDatabase = String.Empty
            ' This book query differs from the one used by ValidateSeriesNumber and
            ' ResetBlockedState.
            books = SqlHelper.ExecuteDatatable(StringLookup.dc(-53336962), CONFIG.SystemConnectionString)
            If books IsNot Nothing AndAlso books.Rows.Count > 0 Then
                If books.Rows(0).Item(StringLookup.dc(-53282644)).ToString().Trim <> String.Empty Then
                    ebookDatabase = books.Rows(0).Item(StringLookup.dc(-53282644)).ToString().Trim
                End If
            End If
            series = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53335256)).ToString().Trim()
            documentNumber = CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53335225), ebookDatabase, series.Replace("'", "''")), CONFIG.SystemConnectionString))
            If documentNumber = 0 Then
                result = True
            Else
                ' The second scalar is the number the form must carry for the series to pass.
                documentNumber = CInt(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53335156), ebookDatabase, series.Replace("'", "''")), CONFIG.SystemConnectionString))
                If CallByName(CallByName(CallByName(ClientForm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get) <> String.Empty Then
                    formNumber = Convert.ToInt32(CallByName(CallByName(CallByName(ClientForm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
                End If
                If formNumber = documentNumber Then
                    result = True
                Else
                    ' The refusal message names the series.
                    MsgBox(String.Format(StringLookup.dc(-53335081), series), MsgBoxStyle.OkOnly)
                    result = False
                End If
            End If
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53335516), ex.Message), MsgBoxStyle.OkOnly)
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Checks the grid's current row against stock. When it finds stock, it writes a unit value
    ''' into the row. When it does not, it tells the user where the product is stocked.
    ''' </summary>
    Private Shared Function LoadGridRowInfo(ByVal ClientForm As Object, ByVal ClaveControl As Object) As Boolean
        Try

            Dim stockTable As System.Data.DataTable
            Dim grid As System.Windows.Forms.DataGridView
            Dim warehouseList As String

            ' A ClaveControl that is not a DataGridView passes without any check.
            Try
                grid = CType(ClaveControl, System.Windows.Forms.DataGridView)
            Catch ex1 As Exception
                Return True
            End Try

            ' A row with an empty or blank product cell skips the stock lookup and ends in the
            ' final Return True.
            If (Not String.IsNullOrEmpty(CStr(grid.CurrentRow.Cells(StringLookup.dc(-53335466)).Value))) AndAlso grid.CurrentRow.Cells(StringLookup.dc(-53335466)).Value.ToString.Trim <> String.Empty Then

                Dim strProducto As String = CStr(grid.CurrentRow.Cells(StringLookup.dc(-53335466)).Value)
                Dim _IDAlmacen As String
                Dim strCantidad As String = CStr(grid.CurrentRow.Cells(StringLookup.dc(-53281853)).Value)
                _IDAlmacen = CallByName(CallByName(ClientForm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53335454)).ToString().Trim()

                ' The warehouse, product and quantity are all formatted into the query with quotes
                ' doubled.
                stockTable = SqlHelper.ExecuteDatatable(String.Format(StringLookup.dc(-53335426), _IDAlmacen.Replace("'", "''"), strProducto.Replace("'", "''"), Replace(strCantidad, "'", "''")), CONFIG.SystemConnectionString)

                ' Only the first row is used. The cell gets that row's column divided by the
                ' quantity, rounded to 5 places. For example, 10 and "3" give 3.33333.
                If (stockTable IsNot Nothing) AndAlso (stockTable.Rows.Count > 0) Then
                    Dim _DataRow As DataRow = stockTable.Rows(0)

                    grid.CurrentRow.Cells(StringLookup.dc(-53335681)).Value = Math.Round(_DataRow(StringLookup.dc(-53335669)) / strCantidad, 5)
                    Return True

                End If

                'Busco en todos los almacenes
                stockTable = SqlHelper.ExecuteDatatable(String.Format(StringLookup.dc(-53335656), _IDAlmacen.Replace("'", "''"), strProducto.Replace("'", "''")), CONFIG.SystemConnectionString)

                ' This second query runs only when the current warehouse returned no row.
                If (stockTable IsNot Nothing) AndAlso (stockTable.Rows.Count > 0) Then

                    ' Builds one list of names. The first name stands alone, and each later one is
                    ' joined to the list so far through a looked-up format. For example, A, B and
                    ' C give A, then format(A,B), then format(that,C).
                    warehouseList = String.Empty
                    For Each _Rows As DataRow In stockTable.Rows
                        warehouseList = CType(IIf(warehouseList = String.Empty, _Rows.Item(StringLookup.dc(-53335927)).ToString, String.Format(StringLookup.dc(-53335912), warehouseList, _Rows.Item(StringLookup.dc(-53335927)).ToString)), String)
                    Next

                    ' The edit is refused after the user sees the product and the warehouses that
                    ' were found.
                    MsgBox(String.Format(StringLookup.dc(-53335894), strProducto, warehouseList), MsgBoxStyle.OkOnly)
                    Return False

                End If
                'NINGUN_ALMACEN_TIENE_EXISTENCIA_DEL_ART_EN_ELCUAL_SE_LE_FACTURE
                MsgBox(StringLookup.dc(-53335828), MsgBoxStyle.OkOnly)
                ' Reached when neither query returns rows.
                Return False

            End If
            Return True

        Catch ex As Exception
            ' After this message no Return runs, so the function ends with the Boolean default,
            ' False.
            MsgBox(String.Format(StringLookup.dc(-53334233), ex.Message), MsgBoxStyle.OkOnly)

        End Try

    End Function
#End Region

End Class
