' Stand-in for the host's book framework (LORVAVEX.MINETRA.CoreFoundation): books, their
' documents and datasets, backed by the stand-in database (table Books: BookCode,
' HeaderTableName, DetailTableName; a document is the header row and the detail rows whose
' NumDoc is its number). Only the members that xBook calls.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports Mono.Data.Sqlite

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

    Public Class CLS_BookInfo
        Public Property HeaderTableName As String
        Public Property DetailTableName As String
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

    Public Class CLS_Book

        ''' <summary>The book registered under the code (a text, a number or an enumEJBOOK member).</summary>
        Public Function GetBook(ByVal code As Object) As EntityObjects.CLS_BookInfo
            Dim dt As DataTable = Consulta.Ejecutar("SELECT HeaderTableName, DetailTableName FROM Books WHERE BookCode = @p", CONFIG.SystemConnectionString, code.ToString)
            If dt.Rows.Count = 0 Then Throw New ArgumentException(String.Format("Book '{0}' not found.", code))
            Return New EntityObjects.CLS_BookInfo With {.HeaderTableName = dt.Rows(0)("HeaderTableName").ToString, .DetailTableName = dt.Rows(0)("DetailTableName").ToString}
        End Function

        ''' <summary>The book of a book type, which is its code.</summary>
        Public Function BookType(ByVal type As Object) As EntityObjects.CLS_BookInfo
            Return GetBook(type)
        End Function

    End Class

    Public Class CLS_Book_Document

        Private ReadOnly book As EntityObjects.CLS_BookInfo
        Public Property dtEnc As DataTable
        Public Property dtDet As DataTable

        Public Sub New(ByVal bookInfo As EntityObjects.CLS_BookInfo)
            book = bookInfo
        End Sub

        ''' <summary>Loads document n: its header row(s) and its detail rows.</summary>
        Public Sub SetNumDocto(ByVal n As Integer)
            dtEnc = Consulta.Ejecutar(String.Format("SELECT * FROM [{0}] WHERE NumDoc = @p", book.HeaderTableName), CONFIG.SystemConnectionString, n)
            If Not String.IsNullOrEmpty(book.DetailTableName) Then
                dtDet = Consulta.Ejecutar(String.Format("SELECT * FROM [{0}] WHERE NumDoc = @p", book.DetailTableName), CONFIG.SystemConnectionString, n)
            End If
        End Sub

    End Class

    Public Class CLS_BookDataset

        Public Property HeaderTable As DataTable

        ''' <summary>The result of the SQL when it is a statement, else the book's header rows that match the filter.</summary>
        Public Sub New(ByVal bookCode As String, ByVal sqlOrFilter As String)
            If sqlOrFilter.TrimStart.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
                HeaderTable = SqlHelper.ExecuteDatatable(sqlOrFilter, CONFIG.SystemConnectionString)
            Else
                Dim tabla As String = New CLS_Book().GetBook(bookCode).HeaderTableName
                HeaderTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] WHERE {1}", tabla, sqlOrFilter), CONFIG.SystemConnectionString)
            End If
        End Sub

    End Class

    ''' <summary>The stand-in's own look-ups, with their one value bound as @p.</summary>
    Friend Class Consulta
        Friend Shared Function Ejecutar(ByVal sql As String, ByVal connectionString As String, ByVal valor As Object) As DataTable
            Using cn As New SqliteConnection(connectionString), cmd As New SqliteCommand(sql, cn)
                cn.Open()
                cmd.Parameters.AddWithValue("@p", valor)
                Dim tabla As New DataTable
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    tabla.Load(reader)
                End Using
                Return tabla
            End Using
        End Function
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

    Public Class CLS_AccountingSystemInfo
        Public Property Id As Integer
        Public Property BookRelacionCuentaDepto As Integer
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

    Public Class CLS_AccountingSystemBAL
        ''' <summary>The accounting system of the book; an empty one (Id 0) when none is set.</summary>
        Public Function GetEntityObjects(ByVal bookId As Integer) As EntityObjects.InternalBooks.CLS_AccountingSystemInfo
            Dim dt As DataTable = Consulta.Ejecutar("SELECT Id, BookRelacionCuentaDepto FROM AccountingSystem WHERE Id = @p", CONFIG.SystemConnectionString, bookId)
            Dim info As New EntityObjects.InternalBooks.CLS_AccountingSystemInfo
            If dt.Rows.Count > 0 Then
                info.Id = CInt(dt.Rows(0)("Id"))
                info.BookRelacionCuentaDepto = CInt(dt.Rows(0)("BookRelacionCuentaDepto"))
            End If
            Return info
        End Function
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

    Public Class Functions
        Public Shared Function GetHeaderTableName(ByVal bookCode As String) As String
            Return New BusinessLayer.CLS_Book().GetBook(bookCode).HeaderTableName
        End Function
    End Class

    Public Class CLS_MAESTRA
        Public Property ConnectionString As String
        Public Function GetHeaderTableName(ByVal bookCode As String) As String
            Dim dt As DataTable = BusinessLayer.Consulta.Ejecutar("SELECT HeaderTableName FROM Books WHERE BookCode = @p", ConnectionString, bookCode)
            Return If(dt.Rows.Count > 0, dt.Rows(0)(0).ToString, String.Empty)
        End Function
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccessLayer

    ''' <summary>SQL texts of the extra-charge book, written for the stand-in schema.</summary>
    Public Class CLS_AccessDB
        Public Const SQL_SELECT_DOCUMENTTYPEGRID As String = "SELECT CodigoProc, CodigoItemExc FROM DocumentTypeGrid ORDER BY CodigoBook"
        Public Const SQL_SELECT_DOCUMENTTYPEGRID_BOOK As String = "SELECT CodigoProc, CodigoItemExc FROM DocumentTypeGrid WHERE CodigoBook = '{0}'"
        Public Const SQL_SELECT_ITEMEXTRA_VALOR As String = "SELECT Codigo, Valor2 FROM ItemExtraValor WHERE CodigoItemExc = '{0}' AND Quantidade = {1} AND Documento = '{2}'"
        Public Const SQL_SELECT_FN_PROCNASA_01 As String = "SELECT QtdDocumentos FROM ItemExtraGrupo WHERE SBId = '"
        Public Const SQL_SELECT_FN_PROCNASA_03 As String = "SELECT Variacao FROM ItemExtraGrupo WHERE SBId = '"
        Public Const SQL_SELECT_FN_PROCNASA_04 As String = "SELECT ModoChamada FROM ItemExtraGrupo WHERE SBId = '"
        Public Const SQL_SELECT_FN_PROCNASA_011 As String = "' AND ItemExtra = '{0}'"
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.eBook

    Public Enum enumEJBOOK
        eJBOOK
        DTE
    End Enum

    Public Class eBookFields
        Public Class eBook1
            Public Const Cod_Usr_Act As String = "Cod_Usr_Act"
            Public Const Cod_Usr_Proc As String = "Cod_Usr_Proc"
        End Class
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

    Public Class CLS_ProjectInfo
        Public Property Id As Integer
        Public Property EbookDatabase As String
    End Class

End Namespace

Namespace LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer

    ''' <summary>The host's project list, kept by the stand-in in Projects.xml beside the program.</summary>
    Public Class CLS_Project
        Public ReadOnly Property DeserializeProjects As List(Of EntityObjects.CLS_ProjectInfo)
            Get
                Dim archivo As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects.xml")
                If Not IO.File.Exists(archivo) Then Return New List(Of EntityObjects.CLS_ProjectInfo)
                Using lector As IO.Stream = IO.File.OpenRead(archivo)
                    Return CType(New Xml.Serialization.XmlSerializer(GetType(List(Of EntityObjects.CLS_ProjectInfo))).Deserialize(lector), List(Of EntityObjects.CLS_ProjectInfo))
                End Using
            End Get
        End Property
    End Class

End Namespace
