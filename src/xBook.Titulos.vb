Imports LORVAVEX.MINETRA.xBook.UI
Imports LORVAVEX.MINETRA.xBook.UI.BaseApp
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DTS.CORE
Partial Public Class xBook


#Region "Methods"

#Region "Calculate"

    ''' <summary>
    ''' Fills the detail's total_amount from the xbook.ct_logic row that matches the detail's
    ''' ct_logic code. The header's ct_base picks which amount column is copied. It returns True
    ''' when it finishes and the default False when an error reaches the Catch.
    ''' </summary>
    Private Shared Function SyncAmountFromDatabase(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            Dim ct_base As String = String.Empty
            Dim ds As DataTable
            Dim total_amount As Double
            Dim ct_logic As String = String.Empty

            If Not f.MasterDetail.HeaderRecord Is Nothing And Not f.MasterDetail.DetailRecord Is Nothing Then
                ct_base = f.MasterDetail.HeaderRecord.Item("ct_base").ToString.Trim
                ct_logic = f.MasterDetail.DetailRecord.Item("ct_logic").ToString.Trim
            End If

            ' With no code, nothing is looked up or written. An empty header base falls back to
            ' "ct_logic", which reads the total_amount column.
            If Not String.IsNullOrEmpty(ct_logic) Then
                If String.IsNullOrEmpty(ct_base) Then
                    ct_base = "ct_logic"
                End If
                ' Single quotes are doubled so that a code such as O'B stays inside the string
                ' literal.
                ds = DataAccess.SqlHelper.ExecuteDatatable("select * from xbook.ct_logic where ct_logic  ='" & ct_logic.Replace("'", "''") & "'", CONFIG.SystemConnectionString)

                If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then

                    ' A ct_base that matches no case leaves total_amount at 0, and that 0 is still
                    ' written below. The trimmed text is converted to Double implicitly, so
                    ' non-numeric or empty column text throws to the Catch before anything is
                    ' written.
                    Select Case ct_base
                        Case "ct_logic"
                            total_amount = ds.Rows(0).Item("total_amount").ToString.Trim
                        Case "ct_base"
                            total_amount = ds.Rows(0).Item("base_amount").ToString.Trim
                        Case "ct_short_name"
                            total_amount = ds.Rows(0).Item("short_amount").ToString.Trim
                    End Select

                    f.MasterDetail.DetailRecord.SetValue("total_amount", total_amount)
                End If
            End If
            Return True

        Catch ex As Exception
            MessageBox.Show(String.Format("Error calculando el registro del titulo {0}.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Fills an empty header ct_base from the xbook.ct_logic row whose ct_short_name matches the
    ''' detail's. When this runs before SyncAmountFromDatabase, the base it writes decides which
    ''' amount column that method copies.
    ''' </summary>
    Private Shared Function SetFieldFromDatabase(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            Dim ct_base As String = String.Empty
            Dim ct_short_name As String = String.Empty

            If Not f.MasterDetail.HeaderRecord Is Nothing And Not f.MasterDetail.DetailRecord Is Nothing Then
                ct_base = f.MasterDetail.HeaderRecord.Item("ct_base").ToString.Trim
                ct_short_name = f.MasterDetail.DetailRecord.Item("ct_short_name").ToString.Trim

                ' An existing base is never overwritten, and only the first matching row is used.
                If String.IsNullOrEmpty(ct_base) And Not String.IsNullOrEmpty(ct_short_name) Then
                    Dim ds As DataTable = DataAccess.SqlHelper.ExecuteDatatable("select * from xbook.ct_logic where ct_short_name  ='" & ct_short_name.Replace("'", "''") & "'", CONFIG.SystemConnectionString)

                    If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                        Dim ct_value As String = ds.Rows(0).Item("ct_base").ToString.Trim
                        f.MasterDetail.HeaderRecord.SetValue("ct_base", ct_value)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("Error calculando el registro del titulo {0}.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copies new_title_name and new_title_number onto title_name and title_number only when
    ''' update_title is "S" or "s" after trimming. Empty new values are copied as empty strings.
    ''' </summary>
    Private Shared Function NormalizeAndSetValues(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            Dim update_title As String
            Dim title_name As String
            Dim title_number As String

            If Not f.Entity.CurrentRecord Is Nothing Then
                update_title = f.Entity.CurrentRecord.Item("update_title").ToString.Trim
                title_name = f.Entity.CurrentRecord.Item("new_title_name").ToString.Trim
                title_number = f.Entity.CurrentRecord.Item("new_title_number").ToString.Trim

                If Not String.IsNullOrEmpty(update_title) AndAlso update_title.ToUpper = "S" Then
                    f.Entity.CurrentRecord.SetValue("title_name", title_name)
                    f.Entity.CurrentRecord.SetValue("title_number", title_number)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("Error calculando el registro del titulo {0}.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Stores the whole years elapsed since corrective_date in corrective_years.
    ''' </summary>
    Private Shared Function SetAgeInYears(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            Dim years As Integer
            Dim corrective_date As DateTime

            If Not f.Entity.CurrentRecord Is Nothing Then
                ' A null date fails the conversion to DateTime and goes to the Catch, so nothing
                ' is written.
                corrective_date = f.Entity.CurrentRecord.Item("corrective_date")

                ' DateDiff counts month boundaries crossed and Fix truncates toward zero. So 30
                ' months gives 2.5 and then 2, and a date 30 months ahead gives -2.
                years = CInt(Fix(DateDiff("m", corrective_date, Date.Now) / 12))
                f.Entity.CurrentRecord.SetValue("corrective_years", years)
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("Error calculando el registro del titulo {0}.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Treats doc_idx as a file path, loads that file as XML and copies the text of root_file/idx
    ''' under the root element into IDx. A blank path does nothing.
    ''' </summary>
    Private Shared Function LoadXmlSettingValue(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            Dim doc_idx As String = f.CurrentRecord.Item("doc_idx").ToString.Trim()

            If Not String.IsNullOrEmpty(doc_idx) Then
                If Not FileIO.FileSystem.FileExists(doc_idx) Then
                    MessageBox.Show("No se encontro el archivo " & doc_idx, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Function
                End If

                Dim xml_doc As New System.Xml.XmlDocument
                ' Clearing the resolver stops Load from fetching any external DTDs or entities
                ' that the file references.
                xml_doc.XmlResolver = Nothing
                xml_doc.Load(doc_idx)
                ' If the node is absent, SelectSingleNode returns Nothing and reading InnerText
                ' throws to the Catch, so IDx keeps its old value.
                Dim value_idx As String = xml_doc.DocumentElement.SelectSingleNode("root_file/idx").InnerText
                f.CurrentRecord.SetValue("IDx", value_idx)
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("Error consultando el Titulo {0}.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Starts DocumentViewer.exe with one argument string made of the current user's login,
    ''' password and the record's document_path, joined by commas. Shell returns without waiting for
    ''' the viewer to exit.
    ''' </summary>
    Private Shared Function LaunchExternalTool(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            If Not f.CurrentRecord Is Nothing Then
                Dim strdocument As String = f.CurrentRecord.Item("document_path").ToString.Trim()
                If Not String.IsNullOrEmpty(strdocument) Then
                    Dim args As String = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login & "," & LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password & "," & strdocument

                    Shell(String.Concat("DocumentViewer.exe ", args), AppWinStyle.NormalFocus)
                Else
                    MessageBox.Show("No hay documento asociado", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Error calculando el registo del titulo {0}.", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copies total_amount from the xbook.job_hours row identified by the record's cost_center code
    ''' into imputation_amount.
    ''' </summary>
    Private Shared Function LoadBalanceFromCode(ByVal f As Object, ByVal sender As Object) As Boolean

        Try
            Dim consult As String
            Dim ct_cost_center As String
            Dim ds As DataTable
            Dim m_unitario As Double
            Dim ct_logic As String
            Dim id_imputate As String
            Dim id_activity As Long

            If Not f.CurrentRecord Is Nothing Then
                ct_cost_center = f.CurrentRecord.Item("cost_center").ToString.Trim
                If Not String.IsNullOrEmpty(ct_cost_center) Then
                    ' Mid positions are 1-based and characters 4 and 8 are skipped, so
                    ' "ABC-DEF-000000123" gives "ABC", "DEF" and 123. A code that is too short, or
                    ' non-numeric in positions 9 to 17, makes CLng throw to the Catch.
                    ct_logic = Mid(ct_cost_center, 1, 3)
                    id_imputate = Mid(ct_cost_center, 5, 3)
                    id_activity = CLng(Mid(ct_cost_center, 9, 9))

                    consult = "select *  from xbook.job_hours "
                    ' CStr of the Long drops leading zeros, so entry_exit_number is matched as
                    ' "123", not "000000123".
                    consult = consult & " where ct_logic ='" & ct_logic.Replace("'", "''") & "' and id_imputate ='" & id_imputate.Replace("'", "''") & "' and entry_exit_number='" & CStr(id_activity)
                    consult &= "'"

                    ds = DataAccess.SqlHelper.ExecuteDatatable(consult, CONFIG.SystemConnectionString)
                    If Not ds Is Nothing AndAlso ds.Rows.Count > 0 Then
                        ' Only the first matching row is used. A null total_amount makes CDbl
                        ' throw, and nothing is written.
                        m_unitario = CDbl(ds.Rows(0).Item("total_amount"))

                        f.CurrentRecord.SetValue("imputation_amount", m_unitario)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("Error calculando el registro del titulo {0}.", ex.Message))
        End Try
    End Function


#End Region

#End Region

End Class
