' Builds a catalog of predefined balance queries and provides the checks used when editing asset
' records: RFC format and length checks, an asset status check, and a consecutive-number check
' against the inventory database. The catalog is a DataTable of id, title, description and SQL
' text; its queries read from ST_Vw_Saldos_ and leave @-named parameters for whoever runs them to
' bind. The checks take controls as Object and reach Text, SelectedItem and Focus through late
' binding, so any control exposing those members can be passed in. Each check reports a problem
' with a message box and answers True to continue or False to stop. When one of them catches an
' exception it shows the message and reaches End Function without a Return, so the Boolean default
' False is returned.
Imports System.Text
Imports System.Text.RegularExpressions
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook


    ''' <summary>
    ''' Builds a new table on every call. Rows are added in the order written, so row position
    ''' follows the sequence below. Entries whose SQL is String.Empty carry only a title and a
    ''' description, with no query text.
    ''' </summary>
    Public Shared Function Get_Funcion_Avanzada_(ByVal Proyecto As String) As DataTable
        ' The columns are added without a type, so all four default to String.
        Dim dtReport As New DataTable
        dtReport.Columns.Add("id")
        dtReport.Columns.Add("title")
        dtReport.Columns.Add("description")
        dtReport.Columns.Add("SQL")
        Dim dr As DataRow
        'SENENTENCIA DE ACTIVO FIJO DE CLASE DIFERENTE
        dr = dtReport.NewRow
        dr("id") = 1
        dr("title") = "Activo fijo de clase diferente"
        dr("description") = "Trae las partidas presupuestales seleccionadas en el árbol"
        ' Query 1 takes no parameters. It keeps rows with NO_CLASIFICADO = 0 whose CO_CLASE and
        ' NO_CONSECUTIVO both differ from '_'.
        dr("SQL") = "SELECT * FROM ST_Vw_Saldos_ WHERE "
        dr("SQL") &= "(NO_CLASIFICADO = 0) AND (CO_CLASE <>'_') AND (NO_CONSECUTIVO<>'_') "
        dtReport.Rows.Add(dr)

        'LISTADO DE CUENTAS CONTABLES
        dr = dtReport.NewRow
        dr("id") = 2
        dr("title") = "Saldos por Partida"
        dr("description") = "Cuenta contables de acuerdo a la partida seleccionada"
        ' Query 2 joins four conditions with AND, so a row must match every one of @Eje,
        ' @CO_ProGasto, @CO_PARTIDA and @CO_AUXILIAR_1. SQL Server rejects the command if any of
        ' these names is not bound when it runs.
        dr("SQL") = "SELECT *  FROM ST_Vw_Saldos_ WHERE "
        dr("SQL") &= "CO_EJE         = @Eje AND "
        dr("SQL") &= "CO_ProGasto    = @CO_ProGasto AND "
        dr("SQL") &= "CO_PARTIDA     = @CO_PARTIDA AND "
        dr("SQL") &= "CO_AUXILIAR_1  = @CO_AUXILIAR_1 "
        dtReport.Rows.Add(dr)

        'LISTA EL ACTIVO FIJO
        dr = dtReport.NewRow
        dr("id") = 3
        dr("title") = "Activo fijo de clase específica"
        dr("description") = "Lista los activosde acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'SALDOS FINALES
        dr = dtReport.NewRow
        dr("id") = 4
        dr("title") = "Saldos finales"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'INFORMACION DE PASIVO HASTA EL NIVEL 3
        dr = dtReport.NewRow
        dr("id") = 5
        dr("title") = "Información de pasivo hasta el nivel 3"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        dr = dtReport.NewRow
        dr("id") = 6
        dr("title") = "Información de Activo"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        dr = dtReport.NewRow
        dr("id") = 6
        dr("title") = "Información de Activo"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        ' Query 7 returns four columns, with CO_Acreedor renamed to Acreedor. It keeps rows whose
        ' CO_SALDO is not '_' while CO_CLASE and NO_CONSECUTIVO both equal '_', and only those
        ' with a negative ND_AvanceIngresos that match the three @ parameters.
        Dim vSQL As New StringBuilder("SELECT ND_CuentaContable,CO_BienInmueble,CO_Acreedor AS Acreedor,Icpp_Pais ")
        ' The bare AppendLine ends the SELECT line, so FROM starts on a line of its own. Each
        ' later AppendLine adds a trailing space and a newline, and SQL reads both as whitespace
        ' between clauses.
        vSQL.AppendLine()
        vSQL.AppendLine("FROM ST_Vw_Saldos_ ")
        vSQL.AppendLine("WHERE ")
        vSQL.AppendLine("(NO_CLASIFICADO=0) AND ")
        vSQL.AppendLine("(CO_SALDO!='_') AND (CO_CLASE ='_' AND NO_CONSECUTIVO='_') ")
        vSQL.AppendLine("AND ND_AvanceIngresos<0 ")
        vSQL.AppendLine("AND CO_RUBRO=@CO_RUBRO ")
        vSQL.AppendLine("AND ND_SUBCUENTA=@ND_SUBCUENTA ")
        vSQL.AppendLine("AND CO_AUXILIAR_1=@CO_AUXILIAR_1 ")
        dr = dtReport.NewRow
        dr("id") = 7
        dr("title") = "Precarga de pasivos a determinar"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = vSQL
        dtReport.Rows.Add(dr)


        'AREA DE SUPERAVIT
        dr = dtReport.NewRow
        dr("id") = 8
        dr("title") = "Área de superávit"
        dr("description") = "Lista los activos de la cuenta de superávit"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'PRECARGA DE PASIVOS
        dr = dtReport.NewRow
        dr("id") = 9
        dr("title") = "Precarga de pasivos"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        ' Query 10 repeats query 7's filter without the ND_AvanceIngresos test and adds
        ' CO_Acreedor <> '', so only rows with a non-blank creditor code come back. Rows whose
        ' CO_Acreedor is NULL are dropped too, because a comparison with NULL is never true.
        vSQL = New StringBuilder("SELECT ND_CuentaContable,CO_BienInmueble,CO_Acreedor AS Acreedor,Icpp_Pais ")
        vSQL.AppendLine()
        vSQL.AppendLine("FROM ST_Vw_Saldos_ ")
        vSQL.AppendLine("WHERE ")
        vSQL.AppendLine("(NO_CLASIFICADO=0) AND ")
        vSQL.AppendLine("(CO_SALDO!='_') AND (CO_CLASE ='_' AND NO_CONSECUTIVO='_') ")
        vSQL.AppendLine("AND CO_RUBRO=@CO_RUBRO ")
        vSQL.AppendLine("AND ND_SUBCUENTA=@ND_SUBCUENTA ")
        vSQL.AppendLine("AND CO_AUXILIAR_1=@CO_AUXILIAR_1 ")
        vSQL.AppendLine("AND CO_Acreedor <> '' ")

        dr = dtReport.NewRow
        dr("id") = 10
        dr("title") = "Precarga de pasivos Con Acreedor"
        dr("description") = "Lista los saldos finales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = vSQL.ToString
        dtReport.Rows.Add(dr)

        'PRECARA DE SALDOS INICIALES 
        vSQL = New StringBuilder("SELECT ND_CuentaContable,CO_BienInmueble,CO_Acreedor AS Acreedor,Icpp_Pais ")
        vSQL.AppendLine()
        vSQL.AppendLine("FROM ST_Vw_Saldos_ ")
        vSQL.AppendLine("WHERE ")
        vSQL.AppendLine("(NO_CLASIFICADO=0) AND ")
        vSQL.AppendLine("(CO_SALDO!='_') AND (CO_CLASE ='_' AND NO_CONSECUTIVO='_') ")
        ' CO_RUBRO is compared as text, so BETWEEN follows string order. For example, '1220' lies
        ' between '1215' and '1229' and is returned, while '1230' falls outside every listed
        ' range. The outer parentheses wrap both OR groups, so the whole range test is joined by
        ' AND to the earlier conditions as one unit.
        vSQL.AppendLine("AND (( CO_RUBRO BETWEEN '1215' AND '1229' OR CO_RUBRO BETWEEN '1235' AND '1349' OR CO_RUBRO BETWEEN '1411' AND '1429' OR CO_RUBRO BETWEEN '1441' AND '1449' ) ")
        vSQL.AppendLine(" OR ( CO_RUBRO BETWEEN '2431' AND '2449' OR CO_RUBRO BETWEEN '2531' AND '2599' OR CO_RUBRO BETWEEN '1521' AND '1529' OR CO_RUBRO BETWEEN '1531' AND '1539' OR CO_RUBRO BETWEEN '2531' AND '2539' )) ")
        dr = dtReport.NewRow
        dr("id") = 11
        dr("title") = "Precarga de saldos iniciales"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = vSQL.ToString
        dtReport.Rows.Add(dr)

        'PRECARGA DE DEPRECIACION
        dr = dtReport.NewRow
        dr("id") = 12
        dr("title") = "Precarga de depreciación"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:" & vbCrLf
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'PRECARGA DE DEPRECIACION ACUMULADA A LA BAJA
        dr = dtReport.NewRow
        dr("id") = 13
        dr("title") = "Precarga de depreciación acumulada a la baja"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'PRECARGA DE AMORTIZACION
        dr = dtReport.NewRow
        dr("id") = 14
        dr("title") = "Precarga de depreciación acumulada a la baja"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'ACTUALIZACION DE CLAVE ACREEDOR---------------------------------------
        dr = dtReport.NewRow
        dr("id") = 15
        dr("title") = "ACTUALIZACIÓN DE CLAVE ACREEDOR"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'ACTUALIZACION DE CLAVE DEL ACREEDOR AL FOLIO DEL DERECHO
        vSQL = New StringBuilder("SELECT ND_CuentaContable,CO_BienInmueble,CO_Acreedor AS Acreedor,Icpp_Pais  ")
        vSQL.AppendLine()
        vSQL.AppendLine("FROM ST_Vw_Saldos_ ")
        vSQL.AppendLine("WHERE  ")
        vSQL.AppendLine("(NO_CLASIFICADO=0) AND  ")
        ' Query 16 reverses the class test of queries 7 to 11: here CO_CLASE and NO_CONSECUTIVO
        ' must both differ from '_'.
        vSQL.AppendLine("(CO_SALDO!='_') AND (CO_CLASE !='_' AND NO_CONSECUTIVO !='_')  ")
        ' The rubro must start with 4 or 5 and have exactly four characters, so '4101' qualifies
        ' and '41' or '41010' does not. Rows also need a nonzero original charge or credit and a
        ' nonzero ND_AvanceIngresos.
        vSQL.AppendLine(" AND (CO_RUBRO LIKE '4%%' OR CO_RUBRO LIKE '5%')")
        vSQL.AppendLine(" AND (LEN( CO_RUBRO)=4 )")
        vSQL.AppendLine("AND (ND_CargosOriginales<>0 OR ND_AbonosOriginales<>0)")
        vSQL.AppendLine("AND (ND_AvanceIngresos<>0) ")

        dr = dtReport.NewRow
        dr("id") = 16
        dr("title") = "ACTUALIZACIÓN DE CLAVE DEL ACREEDOR AL FOLIO DEL DERECHO"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = vSQL.ToString
        dtReport.Rows.Add(dr)

        'ACTUALIZACIÓN DE CONSECUTIVO
        dr = dtReport.NewRow
        dr("id") = 17
        dr("title") = "ACTUALIZACIÓN DE CONSECUTIVO"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'auxiliares de uno y tres de bienes muebles e inmuebles
        dr = dtReport.NewRow
        dr("id") = 18
        dr("title") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'saldos iniciales
        dr = dtReport.NewRow
        dr("id") = 19
        dr("title") = "SALDOS INICIALES"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Saldos iniciales sin FF y falta año en partidas
        dr = dtReport.NewRow
        dr("id") = 20
        dr("title") = "Saldos iniciales sin fuente de financiamiento y atributo"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Saldos iniciales sin Atributo
        dr = dtReport.NewRow
        dr("id") = 21
        dr("title") = "Saldos iniciales sin Atributo"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Actualización de importes de activo fijo
        dr = dtReport.NewRow
        dr("id") = 22
        dr("title") = "Actualización de importes de activo fijo"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Actualización de depreciación
        dr = dtReport.NewRow
        dr("id") = 23
        dr("title") = "Actualización de depreciación"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Actualización de amortización
        dr = dtReport.NewRow
        dr("id") = 24
        dr("title") = "Actualización de amortización"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Eliminar fuente de financiamiento de pasivo circulante
        dr = dtReport.NewRow
        dr("id") = 25
        dr("title") = "Eliminar fuente de financiamiento de pasivo circulante"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales
        dr = dtReport.NewRow
        dr("id") = 26
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales sin deuda
        dr = dtReport.NewRow
        dr("id") = 27
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("description") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales con deuda
        dr = dtReport.NewRow
        dr("id") = 28
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales con deuda"
        dr("description") = "Modificar fuente de financiamiento de saldos iniciales con deuda"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales
        dr = dtReport.NewRow
        dr("id") = 29
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales con deuda"
        dr("description") = "Modificar fuente de financiamiento de saldos iniciales con deuda"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales sin deuda
        dr = dtReport.NewRow
        dr("id") = 30
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("description") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales con deuda
        dr = dtReport.NewRow
        dr("id") = 31
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales con deuda."
        dr("description") = "Modificar fuente de financiamiento de saldos iniciales con deuda."
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento de saldos iniciales sin deuda
        dr = dtReport.NewRow
        dr("id") = 32
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("description") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento y atributo de saldos iniciales con deuda
        dr = dtReport.NewRow
        dr("id") = 33
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales con deuda"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        'Modificar fuente de financiamiento y atributo de saldos iniciales sin deuda
        dr = dtReport.NewRow
        dr("id") = 34
        dr("title") = "Modificar fuente de financiamiento de saldos iniciales sin deuda"
        dr("description") = "Lista los saldos iniciales de acuerdo a las siguientes especificaciones:"
        dr("SQL") = String.Empty
        dtReport.Rows.Add(dr)

        Return dtReport
    End Function

#Region "Bienes_Muebles"
    ''' <summary>
    ''' Shows a fixed notice: assets of the same partida must share one useful life, and the values
    ''' entered will be replaced by the life the registered assets already have. It returns True
    ''' every time, so a caller that tests the result always proceeds.
    ''' </summary>
    Private Shared Function ShowInfoMessage() As Boolean
        MsgBox("Todos los bienes de la misma partida deben de tener la misma vida útil, el programa cambiara los valores indicados a la vida útil que tienen actualmente los activos registrados con la partida seleccionada.")
        Return True
    End Function

    Private Shared Function ValidateAssetStatus(ByVal pobjControl As Object) As Boolean
        Try
            ' Accepts the selection when its Id_ is below 5, so 4 passes and 5 is rejected with a
            ' message. SelectedItem and Id_ are resolved at run time. A control with no selected
            ' item therefore raises an exception, which is caught and shown with the application
            ' title, and the function returns False.
            If pobjControl.SelectedItem.Id_ < 5 Then
                Return True
            Else
                MsgBox("ESTATUS DE ACTIVO INVALIDO")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Valida_Estatus_Activo: " & ex.Message, MinetraLogic.Cat_App.TituloButton, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Shared Function ValidateRegexField(ByVal objControl As Object) As Boolean
        Try
            ' The pattern starts with three letters and an optional pair of digits, then a month
            ' and a day. The day range depends on the month: 01–31 for months 01, 03, 05, 07, 08,
            ' 10 and 12, 01–30 for 04, 06, 09 and 11, and 01–29 for 02, so month 04 cannot be
            ' followed by day 31 in the date part. It ends with an optional two characters, two
            ' letters or digits, and a final digit or letter A.
            Dim strRFC As String = "^[A-Za-z]{3}([01][0-9])?(?:(0[13578]|1[02])(?:0[1-9]|[12][0-9]|3[01])|(0[469]|11)(?:0[1-9]|[12][0-9]|30)|(02)(?:0[1-9]|[12][0-9]))(?:[A-Za-z0-9]{2})?[A-Za-z0-9]{2}[aA0-9]$"
            Dim mRFC = Regex.Match(objControl.Text, strRFC)
            ' The match result only matters when the text is not empty, so an empty field is
            ' accepted. On a failed match, focus goes back to the control so the user can correct
            ' the value in place.
            If objControl.Text <> String.Empty AndAlso mRFC.Success = False Then
                MsgBox("Formato de RFC no valido")
                objControl.Focus()
                Return False
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("Valida_RFC: {0}", ex.Message))
        End Try
    End Function

    Public Shared Function PersonaFisica_RFC(ByVal ClientForm As Object, ByVal sender As Object) As Boolean

        Try
            ' The length rule runs before the format rule: 13 characters for a persona física and
            ' 12 for a persona moral. An 11- or 14-character value is rejected here with the
            ' message. A value of accepted length then goes to CLS_RegEx.IsRFCValidPersonaFisica,
            ' and a False answer from it shows the same message.
            If Len(sender.Text) <> 13 AndAlso Len(sender.Text) <> 12 Then
                MsgBox("El RFC debe contar con 13 dígitos si es persona fisica ó 12 dígitos si es persona moral.")
                Return False
            End If
            If sender.Text = String.Empty OrElse CLS_RegEx.IsRFCValidPersonaFisica(sender.Text) Then
                Return True
            Else
                MsgBox("El RFC debe contar con 13 dígitos si es persona fisica ó 12 dígitos si es persona moral.")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("PersonaFisica_RFC: " & ex.Message, MinetraLogic.Cat_App.TituloButton, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Reads the company's CUENTA_ID_ and uses it as the database name in the BI_DATOSGENERALES
    ''' queries. It then compares the consecutive stored for Codigo with the number typed into
    ''' sender. It returns True when nothing is stored, when the two numbers agree, or when the user
    ''' answers Yes to the prompt. It returns False on No or when an exception is caught.
    ''' </summary>
    Private Shared Function ConfirmRecordReplacement(ByVal sender As Object, ByVal Codigo As String) As Boolean
        Dim mConsecConsult As Integer
        Dim mConsecActual As Integer
        Dim mFlag As Boolean = True
        Dim mCuenta_id_ As String = String.Empty

        Dim dtInventario As New DataTable
        Try
            ' Only the first row of GRL_EMPRESAS is read. If no row comes back, or the value is
            ' blank after trimming, mCuenta_id_ keeps its initial value.
            dtInventario = SqlHelper.ExecuteDatatable("SELECT isnull(CUENTA_ID_,'') CUENTA_ID_ FROM GRL_EMPRESAS", CONFIG.SystemConnectionString)
            If dtInventario IsNot Nothing AndAlso dtInventario.Rows.Count > 0 AndAlso dtInventario.Rows(0).Item("CUENTA_ID_").ToString.Trim <> String.Empty Then
                mCuenta_id_ = dtInventario.Rows(0).Item("CUENTA_ID_").ToString.Trim
            End If

            ' This notice appears on every call, before any comparison is made.
            MsgBox("El consecutivo ha cambiado, han capturado un registro nuevo")
            ' Single quotes in Codigo are doubled, so a code such as A'1 becomes 'A''1' and stays
            ' inside the SQL literal. ISNULL turns a NULL consecutive into 0, and the next test
            ' treats 0 as nothing stored, which returns True.
            mConsecConsult = SqlHelper.ExecuteScalar(String.Format("SELECT top 1 ISNULL(NO_CONSECUTIVO,0) FROM [{0}].[DBO].BI_DATOSGENERALES where cuenta_id_='{1}'", mCuenta_id_, Replace(Codigo, "'", "''")), CONFIG.SystemConnectionString)

            If mConsecConsult = 0 Then
                mFlag = True
            Else
                ' This query has no TOP, and ExecuteScalar takes the first column of the first row
                ' returned. When several rows share the code, the value used therefore depends on
                ' the order the server returns them.
                mConsecConsult = SqlHelper.ExecuteScalar(String.Format("SELECT ISNULL(NO_CONSECUTIVO,0) FROM [{0}].[DBO].BI_DATOSGENERALES where cuenta_id_='{1}'", mCuenta_id_, Replace(Codigo, "'", "''")), CONFIG.SystemConnectionString)
                ' Empty text leaves mConsecActual at 0, which differs from any nonzero stored
                ' value and leads to the prompt. Non-numeric text makes Convert.ToInt32 throw; the
                ' exception is caught and the function returns False. For example, a stored 15
                ' with text "15" returns True, while text "16" asks the user.
                If sender.Text <> String.Empty Then
                    mConsecActual = Convert.ToInt32(sender.Text)
                End If
                If mConsecActual = mConsecConsult Then
                    mFlag = True
                Else
                    mFlag = False
                End If
            End If

            If mFlag = False Then
                ' The user's answer becomes the result: Yes returns True so the caller carries on,
                ' and No returns False.
                If MsgBox(String.Format("El consecutivo ya existe ({0}),[Se cambió el código].", Codigo), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            MsgBox(String.Format("Consecutivo Inventario: {0}", ex.Message))
        End Try
    End Function
#End Region
End Class
