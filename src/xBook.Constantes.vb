Partial Public Class xBook

#Region " Constantes do livro de encargos (item extraordinário) "

    ' Livros e consultas
    Private Const COLUNA_BOOK_CODIGO As String = "ENCARGOS"
    Private Const CONSULTA_ITENS As String = "ITENS"
    Private Const CONSULTA_DOCUMENTOS As String = "DOCUMENTOS"
    ''' <summary>
    ''' The null item code is the one-character text "0", not an empty string, so only that exact
    ''' value matches it.
    ''' </summary>
    Private Const CODIGO_ITEM_NULO As String = "0"

    ' Colunas dos livros
    Private Const COLUNA_CODIGO_ITEM As String = "CodigoItem"
    Private Const COLUNA_DOCUMENT_TYPE_CODIGO As String = "Codigo"
    ''' <summary>
    ''' This and BOOK_ENCARGOS_VALOR2 both hold "Valor2" but are separate constants, so changing one
    ''' leaves the other unchanged.
    ''' </summary>
    Private Const COLUNA_DOCUMENT_TYPE_VALOR2 As String = "Valor2"
    Private Const BOOK_ENCARGOS_VALOR As String = "Valor"
    Private Const BOOK_ENCARGOS_VALOR2 As String = "Valor2"
    Private Const BOOK_ENCARGOS_ROTULO_REGISTRO_SERVICO As String = "RegistroServico"
    ''' <summary>
    ''' GRIDBOOK_COLUNA_TAXA_PASSAGEM below holds the same text, "TaxaPassagem", as a separate
    ''' constant.
    ''' </summary>
    Private Const BOOK_ENCARGOS_ROTULO_TAXA_PASSAGEM As String = "TaxaPassagem"
    Private Const DOCTOSGRID_CODIGO_PROC_NAME As String = "CodigoProc"
    Private Const DOCTOSGRID_CODIGO_ITEM_EXC As String = "CodigoItemExc"

    ' Campos do cabeçalho (grdHeader)
    Private Const CONTEXTOLIVRO_ARRAY_CADDESC As String = "CadDesc"
    Private Const CONTEXTOLIVRO_ARRAY_CODAUX As String = "CodAux"
    Private Const CONTEXTOLIVRO_ARRAY_CODIGO As String = "CodigoLivro"
    Private Const GRIDBOOK_COLUNA_SUBCODIGO As String = "SubCodigo"

    ' Colunas da grade do livro
    Private Const GRIDBOOK_COLUNA_DOCUMENTO As String = "Documento"
    Private Const GRIDBOOK_COLUNA_ITEM_EXTRA_CODIGO As String = "ItemExtra"
    ''' <summary>
    ''' The value is only "ModoChamada"; the rest of the constant's name does not appear in the
    ''' column name.
    ''' </summary>
    Private Const GRIDBOOK_COLUNA_MODO_CHAMADA_QTDADE_PAGINAS As String = "ModoChamada"
    Private Const GRIDBOOK_COLUNA_QTDE As String = "Qtde"
    Private Const GRIDBOOK_COLUNA_QTDE_ORIGINAL As String = "QtdeOriginal"
    Private Const GRIDBOOK_COLUNA_TAXA_PASSAGEM As String = "TaxaPassagem"
    ''' <summary>
    ''' Same text as BOOK_ENCARGOS_VALOR, kept as a separate constant.
    ''' </summary>
    Private Const GRIDBOOK_COLUNA_VALOR As String = "Valor"
    Private Const GRIDBOOK_COLUNA_VALOR_ENCARGO As String = "ValorEncargo"
    Private Const GRIDBOOK_COLUNA_VARIACAO As String = "Variacao"
    Private Const GRIDBOOK_COLUNA_VARIACAO_INFORMADA As String = "VariacaoInformada"
    Private Const GRIDBOOK_COLUNA_VARIACAO_INTERVALO As String = "VariacaoIntervalo"
    Private Const GRIDBOOK_COLUNA_VARIACAO_MAXIMA As String = "VariacaoMaxima"
    Private Const GRIDBOOK_COLUNA_VARIACAO_MINIMA As String = "VariacaoMinima"
    Private Const GRIDBOOK_ITEMEXTRA_COUNTDOCUMENTOS As String = "QtdDocumentos"
    Private Const GRIDBOOK_ROTULO_ITEM_EXTRA As String = "Item Extraordinário"

    ' Filtros
    Private Const FILTRO_CAMPO_VALOR As String = "{0} = '{1}'"
    ''' <summary>
    ''' Together with the next two constants, this builds a filter piece by piece: item A and
    ''' auxiliary code B placed between the three pieces give ItemExtra = 'A' AND CodigoAux = 'B'.
    ''' </summary>
    Private Const FILTRO_ITEM_VALOR_1 As String = "ItemExtra = '"
    Private Const FILTRO_ITEM_VALOR_2 As String = "' AND CodigoAux = '"
    Private Const FILTRO_ITEM_VALOR_3 As String = "'"

    ' Mensagens
    Private Const MSG_CAMPO_OBRIGATORIO As String = "O campo {0} é obrigatório!"
    ''' <summary>
    ''' String.Format placeholders: {0} takes the item and {1} the filter text.
    ''' </summary>
    Private Const MSG_ERRO_CONSULTA_ITEM As String = "Erro na consulta do item: {0} - Filtro: {1}"
    Private Const MSG_ERRO_VALIDACAO_VARIACAO As String = "Erro na validação da variação: {0}"
    ''' <summary>
    ''' {0} is wrapped in single quotes inside the message, e.g. Item 'X' não encontrado!
    ''' </summary>
    Private Const MSG_ITEM_NAO_ENCONTRADO As String = "Item '{0}' não encontrado!"
    Private Const MSG_ITEM_NAO_INFORMADO As String = "Favor informar o item no cabeçalho!"
    Private Const MSG_VALOR_NEGATIVO As String = "O valor do encargo não pode ser negativo!"
    Private Const MSG_VARIACAO_NEGATIVA As String = "A variação não pode ser negativa!"
    ''' <summary>
    ''' The message ends with a space, so text joined after it stays separated. Each of the next two
    ''' constants begins with a space and ends with a period.
    ''' </summary>
    Private Const MSG_VARIACAO_RANGE As String = "A variação informada está fora do intervalo permitido. Informe uma variação "
    Private Const MSG_VARIACAO_RANGE_MAIOR As String = " ou menor."
    Private Const MSG_VARIACAO_RANGE_MENOR As String = " ou maior."

#End Region

End Class
