' Stand-in for the host's objects that a handler receives as Book and sender: sheets, tagged
' controls, workbooks, documents, records, pages, fields, forms and managed controls. Each is a
' plain class with just the members the handlers call, holding its values so that what a
' handler writes can be read back. Windows Forms controls are the real ones.
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace LORVAVEX.MINETRA.Host

    ''' <summary>A field whose Value a handler reads and writes (also a numeric box's Binding).</summary>
    Public Class Field
        Public Property Value As Object
    End Class

    ''' <summary>A control or item that carries a field.</summary>
    Public Class FieldItem
        Public Property Field As New Field
    End Class

    ''' <summary>A record (or a page's fields): values by name.</summary>
    Public Class Record
        Public ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim valor As Object = Nothing
                Values.TryGetValue(name, valor)
                Return valor
            End Get
        End Property

        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Values(name) = value
        End Sub
    End Class

#Region " Sheet book "

    Public Class SheetBook
        Public Property ActiveSheet As New Sheet
    End Class

    Public Class Sheet
        Public ReadOnly Ranges As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Cells As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly HiddenRows As New HashSet(Of String)

        Public Function Range(ByVal name As String) As Object
            Return Ranges(name)
        End Function

        Public Sub SetHidden(ByVal row As String, ByVal hidden As Boolean)
            If hidden Then HiddenRows.Add(row) Else HiddenRows.Remove(row)
        End Sub

        Public Sub SetValue(ByVal address As String, ByVal value As Object)
            Cells(address) = value
        End Sub

        ''' <summary>Writes the whole number of the named range in words into the cell.</summary>
        Public Sub NumeroALetra(ByVal address As String, ByVal rangeName As String)
            SetValue(address, CLS_Numeric.Num2Text(CLng(Math.Truncate(CDbl(Range(rangeName))))))
        End Sub
    End Class

    ''' <summary>The sheet cell that raised the event.</summary>
    Public Class CellSender
        Public Property Cell As New SheetCell
    End Class

    Public Class SheetCell
        Public Property Address As String
        Public Property Properties As New CellProperties
    End Class

    Public Class CellProperties
        Public ReadOnly Arguments As New Dictionary(Of String, String())

        Public Function Args(ByVal name As String) As String()
            Dim valor As String() = Nothing
            Arguments.TryGetValue(name, valor)
            Return valor
        End Function
    End Class

#End Region

#Region " Tagged-control book and workbook book "

    ''' <summary>A group of controls: one of a book's collections, or a workbook sheet.</summary>
    Public Class ControlGroup
        Public ReadOnly Property Controls As New List(Of Object)
    End Class

    Public Class TaggedBook
        Public ReadOnly Property Collections As New Dictionary(Of String, ControlGroup)
    End Class

    Public Class ControlTag
        Public Property Tag As New TagData
        Public Property Control As Object
        Public Property Field As New Field
    End Class

    ''' <summary>A control of a tagged-control book; its base type is ControlTag.</summary>
    Public Class TaggedControl
        Inherits ControlTag

        Public Sub New(ByVal name As String, ByVal control As Object)
            Tag.Config.Properties.PositiveNames = name
            Me.Control = control
        End Sub
    End Class

    Public Class TagData
        Public Property Config As New TagConfig
    End Class

    Public Class TagConfig
        Public Property Properties As New TagProperties
    End Class

    Public Class TagProperties
        Public Property PositiveNames As String
    End Class

    Public Class WorkbookBook
        Public Property Workbook As New Workbook
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New List(Of ControlGroup)
    End Class

    Public Class LorvavexNumericBox
        Public Property dataBinding As New DataBinding
        Public Property InnerControl As Object
        Public Property Binding As New Field
    End Class

    ''' <summary>A control of a workbook sheet; its base type is LorvavexNumericBox.</summary>
    Public Class NumericBox
        Inherits LorvavexNumericBox

        Public Sub New(ByVal sourceName As String, ByVal innerControl As Object)
            dataBinding.metadata.dataSource.name = sourceName
            Me.InnerControl = innerControl
        End Sub
    End Class

    Public Class DataBinding
        Public Property metadata As New BindingMetadata
    End Class

    Public Class BindingMetadata
        Public Property dataSource As New BindingDataSource
    End Class

    Public Class BindingDataSource
        Public Property name As String
    End Class

#End Region

#Region " Document book "

    Public Class DocumentBook
        Private libro As DocumentBook
        Public Property CurrentDocument As New Document
        Public Property MyDataGrid As DataGridView
        Public Property ControlsPerRow As Integer
        Public Property Text As String
        Public Property TipoDocEnc As String
        Public Property NumDoc As Object

        ''' <summary>The book that the row of controls belongs to; the book itself unless set.</summary>
        Public Property Book As DocumentBook
            Get
                Return If(libro, Me)
            End Get
            Set(ByVal value As DocumentBook)
                libro = value
            End Set
        End Property
    End Class

    Public Class Document
        Inherits Record

        ''' <summary>The column's value; an unset column reads as an empty cell (DBNull).</summary>
        Public Function GetColValue(ByVal column As String) As Object
            Return If(Values.ContainsKey(column), Values(column), DBNull.Value)
        End Function

        Public Sub SetColValue(ByVal column As String, ByVal value As Object)
            SetValue(column, value)
        End Sub
    End Class

    ''' <summary>A control of a document book.</summary>
    Public Class DocumentControl
        Public Property Text As String
        Public Property Book As DocumentBook
    End Class

#End Region

#Region " Record forms and pages "

    Public Class RecordForm
        Public Property MasterDetail As New MasterDetail
        Public Property Entity As New RecordEntity
        Public Property CurrentRecord As New Record
    End Class

    Public Class MasterDetail
        Public Property HeaderRecord As New Record
        Public Property DetailRecord As New Record
    End Class

    Public Class RecordEntity
        Public Property CurrentRecord As New Record
    End Class

    Public Class PageBook
        Public Property SelectedPage As New Page
    End Class

    Public Class Page
        Public Property Fields As New Record
        Public Property Data As New PageData
    End Class

    Public Class PageData
        Public Property Localidades As DataTable
    End Class

    ''' <summary>A control on a page, or the container between it and the page.</summary>
    Public Class PageControl
        Public Property Owner As Object
    End Class

#End Region

#Region " Host forms "

    ''' <summary>The supplier / parameter-record form, with its named controls.</summary>
    Public Class ParameterForm
        Inherits Form

        Public txtRfcProveedor As New TextBox With {.Name = "txtRfcProveedor"}
        Public cmbBSO_VALUE01 As New ComboBox With {.Name = "cmbBSO_VALUE01"}
        Public txtValueStartOldDate As New TextBox With {.Name = "txtValueStartOldDate"}

        Public Sub New()
            Controls.AddRange(New Control() {txtRfcProveedor, cmbBSO_VALUE01, txtValueStartOldDate})
        End Sub
    End Class

    ''' <summary>The service-entry sheet book, with its item grid.</summary>
    Public Class ServiceEntryBook
        Public Property dgItemDocto As New DataGridView
    End Class

    ''' <summary>The extra-charge book: its header grid, the pass-through quantity box, its code and fields.</summary>
    Public Class GridHeaderBook
        Inherits FieldsBook
        Public Property grdHeader As New GridHeader
        Public Property txt_ItemExcepcional_taxapassagem As New TextBox
        Public Property CodigoBook As String
    End Class

    Public Class GridHeader
        Inherits Record

        Public Function GetValue(ByVal column As String) As Object
            Return Values(column)
        End Function
    End Class

    ''' <summary>A book whose header fields are read and written as text.</summary>
    Public Class FieldsBook
        Public Property Fields As New FormFields
    End Class

    Public Class FormFields
        Public ReadOnly Texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Enabled As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

        Public Function GetText(ByVal name As String) As String
            Dim texto As String = Nothing
            Return If(Texts.TryGetValue(name, texto), texto, String.Empty)
        End Function

        Public Sub SetText(ByVal name As String, ByVal text As String)
            Texts(name) = text
        End Sub

        Public Sub SetEnabled(ByVal name As String, ByVal value As Boolean)
            Enabled(name) = value
        End Sub
    End Class

    Public Class AssetList
        Public Property SelectedItem As Asset
    End Class

    Public Class Asset
        Public Property Id_ As Integer
    End Class

#End Region

#Region " Managed controls "

    ''' <summary>A simple element: its data, field manager, parent and manager control.</summary>
    Public Class ObjetoSimple
        Public Property Data As ElementData
        Public Property FieldManager As Object
        Public Property Parent As Object
        Public Property ManagerControl As ManagerControl
        Public Property SelectedItem As ObjetoSimple
        Public Property Focused As Boolean

        Public Sub SetFocus()
            Focused = True
        End Sub
    End Class

    Public Class ElementData
        Public Property Data As String
    End Class

    ''' <summary>The field manager of an element: its text and its Boolean value.</summary>
    Public Class GestorControles
        Public Property Text As String = String.Empty
        Public Property Value As Boolean

        Public Function getValue() As Boolean
            Return Value
        End Function
    End Class

    Public Class ManagerControl
        Public ReadOnly Attributes As New Dictionary(Of String, Object)
        Public ReadOnly Values As New Dictionary(Of String, Object)
        Public ReadOnly Flags As New Dictionary(Of String, Boolean)

        Public Function GetValueAttribute(ByVal name As String) As Object
            Dim valor As Object = Nothing
            Attributes.TryGetValue(name, valor)
            Return valor
        End Function

        Public Sub setValue(ByVal name As String, ByVal value As Object)
            Values(name) = value
        End Sub

        Public Sub setmanagerControlTextValueValue(ByVal expression As String, ByVal value As Boolean)
            Flags(expression) = value
        End Sub
    End Class

#End Region

End Namespace
