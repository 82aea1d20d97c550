''' <summary>
''' Tests the row rules for extra charges on a GridHeaderBook. Header values live in
''' grdHeader.Values, and the row under test is the current row of a grid made by NewGrid. The
''' constructor seeds linked rows in ENCARGOS_ENC, ITENS_ENC, DocumentTypeGrid, ItemExtraGrupo and
''' BoCtrl_ENC and fills the header, so each test changes only the value it probes. Every test calls
''' Validate with a key, then checks the result, the cells the rule filled and the messages
''' collected.
''' </summary>
Public Class ExtraChargeTests

    Private ReadOnly livro As New GridHeaderBook

    Public Sub New()
        NewDatabase()
        Exec("INSERT INTO ENCARGOS_ENC VALUES (1, 'SUB1', 'REG', 'TAXA');" &
             "INSERT INTO ITENS_ENC VALUES (1, 'REG');" &
             "INSERT INTO DocumentTypeGrid VALUES ('L1', 'SB1', 'IE1');" &
             "INSERT INTO ItemExtraGrupo VALUES ('SB1', 'X1', 3, 1.5, 2);" &
             "INSERT INTO BoCtrl_ENC (NumDoc) VALUES (1)")
        ' Each entry is split at '=' into a header key and a value; "CodAux=" stores an empty
        ' string.
        For Each campo In {"CodigoItem=REG", "CadDesc=Registro", "CodAux=", "CodigoLivro=L1", "SubCodigo=REG"}
            livro.grdHeader.Values(campo.Split("="c)(0)) = campo.Split("="c)(1)
        Next
    End Sub

    <Fact>
    Public Sub LoadRowDataFillsTheServiceItemAndRejectsADuplicate()
        Const Colunas As String = "ItemExtra,Valor,QtdDocumentos,Variacao,ModoChamada"
        Dim dialogos As List(Of String) = Nothing
        ' The second argument of NewGrid picks the current row. Row 0 holds item X1 with value 10
        ' and three empty cells for the rule to fill.
        Dim grid As DataGridView = NewGrid(Colunas, 0, New Object() {"X1", 10, Nothing, Nothing, Nothing})
        Assert.True(Validate(livro, grid, "-53298938", dialogos))
        ' The cells receive ItemExtraGrupo's 3, 1.5 and 2 for X1, with QtdDocumentos coming back
        ' as the string "3". The rule still passes after one message about the missing nit.
        Assert.Equal("3", grid.CurrentRow.Cells("QtdDocumentos").Value)
        Assert.Equal(1.5, grid.CurrentRow.Cells("Variacao").Value)
        Assert.Equal(2.0, grid.CurrentRow.Cells("ModoChamada").Value)
        Assert.Contains("Falta digitar el nit", dialogos.Single)

        ' With X1 already on row 0 and row 1 current, the same item is rejected as a duplicate.
        grid = NewGrid(Colunas, 1, New Object() {"X1", 10, Nothing, Nothing, Nothing}, New Object() {"X1", 10, Nothing, Nothing, Nothing})
        Assert.False(Validate(livro, grid, "-53298938", dialogos))
        Assert.Contains("Já foi informado item extraordinário 'X1'", dialogos.Single)

        ' A header item that ITENS_ENC lacks fails with a not-found message naming it.
        livro.grdHeader.Values("CodigoItem") = "NADA"
        Assert.False(Validate(livro, grid, "-53298938", dialogos))
        Assert.Contains("Item 'NADA' não encontrado!", dialogos.Single)
    End Sub

    <Fact>
    Public Sub LoadRowDataOnlyInformsWithoutAHeaderItem()
        Dim dialogos As List(Of String) = Nothing
        ' The header item "0" counts as none: the rule passes but asks for the item.
        livro.grdHeader.Values("CodigoItem") = "0"
        Assert.True(Validate(livro, NewGrid("ItemExtra", 0, New Object() {"X1"}), "-53298938", dialogos))
        Assert.Contains("Favor informar o item no cabeçalho!", dialogos.Single)
    End Sub

    <Fact>
    Public Sub ValidateAmountRejectsANegativeChargeAndCopiesItForTheNullBook()
        Const Colunas As String = "ValorEncargo,VariacaoMinima,VariacaoMaxima,Qtde,Valor"
        Dim dialogos As List(Of String) = Nothing
        livro.grdHeader.Values("CodigoLivro") = "0"
        ' With CodigoLivro "0", a charge of -5 fails, 12 is copied into Valor, and an empty charge
        ' leaves Valor at 7 without a message.
        Assert.False(Validate(livro, NewGrid(Colunas, 0, New Object() {-5, 0, 0, 1, 0}), "-53299060", dialogos))
        Assert.Contains("não pode ser negativo", dialogos.Single)
        Dim grid As DataGridView = NewGrid(Colunas, 0, New Object() {12, 0, 0, 1, 0})
        Assert.True(Validate(livro, grid, "-53299060", dialogos))
        Assert.Equal(12.0, grid.CurrentRow.Cells("Valor").Value)
        grid = NewGrid(Colunas, 0, New Object() {DBNull.Value, 0, 0, 1, 7})
        Assert.True(Validate(livro, grid, "-53299060", dialogos))
        Assert.Empty(dialogos)
        Assert.Equal(7, grid.CurrentRow.Cells("Valor").Value)
    End Sub

    <Fact>
    Public Sub ValidateRangeRejectsANegativeVariationAndWarnsOutOfRange()
        Const Colunas As String = "QtdeOriginal,Qtde,VariacaoInformada,Valor,VariacaoMinima,VariacaoMaxima,VariacaoIntervalo"
        Dim dialogos As List(Of String) = Nothing
        livro.grdHeader.Values("SubCodigo") = "SUB1"
        ' Original quantity 10, new 12, bounds 5 to 20: a variation of -1 fails outright.
        Assert.False(Validate(livro, NewGrid(Colunas, 0, New Object() {10, 12, -1, 10, 5, 20, Nothing}), "-53299101", dialogos))
        Assert.Contains("A variação não pode ser negativa!", dialogos.Single)

        ' A variation of 1 passes with a warning and is stored in VariacaoIntervalo, and 30 also
        ' passes with a warning. The limits 3 and 18 in the warnings equal the bounds 5 and 20
        ' less the 2 between Qtde and QtdeOriginal.
        Dim grid As DataGridView = NewGrid(Colunas, 0, New Object() {10, 12, 1, 10, 5, 20, Nothing})
        Assert.True(Validate(livro, grid, "-53299101", dialogos))
        Assert.EndsWith("Informe uma variação 3 ou maior.", dialogos.Single)
        Assert.Equal(1.0, grid.CurrentRow.Cells("VariacaoIntervalo").Value)

        grid = NewGrid(Colunas, 0, New Object() {10, 12, 30, 10, 5, 20, Nothing})
        Assert.True(Validate(livro, grid, "-53299101", dialogos))
        Assert.EndsWith("Informe uma variação 18 ou menor.", dialogos.Single)
    End Sub

End Class
