' Builds a fixed, in-memory table of numbered entries with four text columns and returns it to the
' caller. The column names and every cell value come from StringLookup.GetString with integer
' keys, so the table holds no literal text. The only input, the project string, decides whether
' two extra rows numbered 1 and 2 are placed first. All later rows are added unconditionally in a
' fixed order. One row's fourth column is assembled line by line with a StringBuilder, and most
' others are built by appending lookup pieces. Any exception ends the build, shows an error
' dialog, and returns Nothing instead of the table.
Imports System.Text


Partial Public Class xBook

    ''' <summary>
    ''' Produces the table from scratch on every call, keeping no state between calls. Proyecto is
    ''' used only in the Select Case below. With a match the result has 54 rows, and without one it
    ''' has 52. Both counts include the repeated numbers 10 and 12.
    ''' </summary>
    Public Shared Function Get_Validacion_Avanzada_(Proyecto As String) As DataTable
        ' The table is created before the Try so the Catch path can discard it. It reaches the
        ' caller only through result, after every row has been added.
        Dim dt As New DataTable
        ' A single DataRow variable is reused for every row. Each row must get a fresh NewRow
        ' before its cells are written, or the writes would change a row already in the table.
        Dim dr As DataRow
        ' sb and result start as Nothing. result stays Nothing unless the whole Try completes.
        Dim sb As StringBuilder = Nothing
        Dim result As DataTable = Nothing

        ' Column creation sits inside the Try too, so an exception from a column lookup also ends
        ' in the dialog and a Nothing result.
        Try
            ' Columns.Add with only a name creates a String column. The integer numbers stored in
            ' the first column later are kept as text, so sorting on that column orders them as
            ' strings: "10" comes before "2". Every dr(...) index below repeats one of these four
            ' keys. An index whose name matches no column makes DataRow throw, which lands in the
            ' Catch.
            dt.Columns.Add(StringLookup.GetString(-53297654))
            dt.Columns.Add(StringLookup.GetString(-53297645))
            dt.Columns.Add(StringLookup.GetString(-53297628))
            dt.Columns.Add(StringLookup.GetString(-53297614))
            ' The block has one Case and no Case Else. When Proyecto equals the looked-up value,
            ' rows 1 and 2 are added. Any other value adds nothing here, and the table starts at
            ' row 3 with no renumbering.
            Select Case Proyecto
                Case StringLookup.GetString(-53297593)
                    ' NewRow returns a detached row with the table's four columns. It stays
                    ' outside the table until Rows.Add, so values written after Add still change
                    ' the stored row.
                    dr = dt.NewRow()
                    dr(StringLookup.GetString(-53297654)) = 1
                    dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299919)
                    dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297592)
                    ' The fourth column is built in pieces. The first piece is assigned with = and
                    ' each later piece is appended with &=, which reads the cell back as Object
                    ' and concatenates the next lookup string. The pieces join in statement order,
                    ' so reordering these lines changes the stored text.
                    dr(StringLookup.GetString(-53297614)) = StringLookup.GetString(-53297484)
                    dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53297417)
                    dt.Rows.Add(dr)


                    ' dr gets a new row here. Writing row 2's values into the old reference would
                    ' overwrite row 1, which is already in the table.
                    dr = dt.NewRow()
                    dr(StringLookup.GetString(-53297654)) = 2
                    dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299893)
                    dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297920)
                    dr(StringLookup.GetString(-53297614)) = StringLookup.GetString(-53297761)
                    dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53297722)
                    dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53297711)
                    dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53297694)
                    dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53298147)
                    dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53298123)


                    ' Row 2 is added only after all six pieces of its fourth column are appended.
                    ' If a lookup throws partway through, the row is never added and the whole
                    ' call returns Nothing.
                    dt.Rows.Add(dr)
            End Select

            ' Everything from here runs for every Proyecto value. Numbering continues at 3 whether
            ' or not rows 1 and 2 exist, so callers cannot assume the first row is number 1.
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 3
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299867)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53298108)
            ' Row 3's fourth column joins nine pieces. Its third piece and its last four keys are
            ' the same keys, in the same places, used by rows 4 and 6. A change meant for that
            ' shared wording has to be repeated in each of the three rows.
            dr(StringLookup.GetString(-53297614)) = StringLookup.GetString(-53297973)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304497)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304417)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304371)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304328)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304765)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304731)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304719)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304703)

            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 4
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299855)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53304675)
            ' Rows 4 and 6 build their fourth columns from nine pieces in the same order. They
            ' differ only in the first and fifth keys, which are this line and the fourth append
            ' below versus their counterparts in row 6. Keep the two rows aligned when editing one
            ' of them.
            dr(StringLookup.GetString(-53297614)) = StringLookup.GetString(-53304582)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53305018)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304417)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304959)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304905)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304765)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304731)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304719)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304703)
            dt.Rows.Add(dr)

            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 5
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299784)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305338)
            ' Row 5 has by far the longest fourth column. It is accumulated one lookup at a time
            ' into the same cell, so its length grows with every &=, and nothing is written to the
            ' row's other columns in between.
            dr(StringLookup.GetString(-53297614)) = StringLookup.GetString(-53305270)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53305153)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53305113)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303485)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303450)
            ' This key is appended again several times further down. Each occurrence is a separate
            ' append, so removing one changes only that position in the text.
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303337)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303751)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303644)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303573)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303553)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303962)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304262)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304143)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302449)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302352)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302722)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302633)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302591)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302530)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302962)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303285)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303221)
            ' This block and the three after it follow one six-key pattern and differ only in
            ' their second and sixth pieces. One key recurs throughout this rule. Keep that
            ' shape when adding or removing a block.
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303103)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303054)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301404)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301337)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301292)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303103)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301688)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301404)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301337)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301616)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303103)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301996)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301404)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301337)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301834)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53303103)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302228)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301404)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53301337)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302126)
            ' After the four repeated blocks, the row continues with single appends. This key
            ' appears again a little further down, so the same text lands twice in the cell.
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302074)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302046)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308668)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308492)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308770)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53309160)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53309027)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307516)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307882)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307785)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308103)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308041)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53302074)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308001)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307969)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307949)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307925)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53307911)
            ' These two keys also appear in the tails of rows 3, 4 and 6. Here they are separated
            ' by two other pieces, so row 5 does not share those rows' four-piece ending as a
            ' block.
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304731)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308341)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308323)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304719)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53286975)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53308173)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53306612)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53306577)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53306409)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53306388)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53306371)

            ' Row 5 joins the table only after its last piece, so a failing lookup anywhere in its
            ' long chain leaves no partial row behind.
            dt.Rows.Add(dr)

            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 6
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299825)
            ' Row 6 uses the same third-column key as row 7, so both rows show identical text in
            ' that column.
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306858)
            dr(StringLookup.GetString(-53297614)) = StringLookup.GetString(-53306747)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53305018)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304417)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304959)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53306674)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304765)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304731)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304719)
            dr(StringLookup.GetString(-53297614)) &= StringLookup.GetString(-53304703)


            dt.Rows.Add(dr)


            ' The builder is created only after row 6 is added, and its sole use is row 7's fourth
            ' column. The constructor seeds it with a first line. The bare AppendLine() then ends
            ' that line, and each of the following fourteen AppendLine calls adds its text plus
            ' Environment.NewLine. The finished value has fifteen lines and ends with a line
            ' break.
            sb = New StringBuilder(StringLookup.GetString(-53307119))
            sb.AppendLine()
            sb.AppendLine(StringLookup.GetString(-53307002))
            sb.AppendLine(StringLookup.GetString(-53306997))
            sb.AppendLine(StringLookup.GetString(-53306913))
            sb.AppendLine(StringLookup.GetString(-53307352))
            sb.AppendLine(StringLookup.GetString(-53307285))
            sb.AppendLine(StringLookup.GetString(-53307235))
            sb.AppendLine(StringLookup.GetString(-53307157))
            sb.AppendLine(StringLookup.GetString(-53305591))
            sb.AppendLine(StringLookup.GetString(-53305567))
            sb.AppendLine(StringLookup.GetString(-53305539))
            sb.AppendLine(StringLookup.GetString(-53305518))
            sb.AppendLine(StringLookup.GetString(-53305483))
            sb.AppendLine(StringLookup.GetString(-53305852))
            sb.AppendLine(StringLookup.GetString(-53305835))



            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 7
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299801)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306858)
            ' ToString copies the builder's current text into the cell. Row 7 is the only row
            ' whose fourth column comes from the builder, while the other rows use direct lookups.
            dr(StringLookup.GetString(-53297614)) = sb.ToString()
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 8
            ' From row 8 onward the fourth column gets String.Empty, not DBNull. An IsNull check
            ' on these cells returns False, and reading them as String gives a zero-length value.
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299746)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305824)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 9
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299723)
            ' Row 9 and row 14 use the same third-column key, so their third cells match while
            ' their second cells differ.
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305760)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 10
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53300169)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305668)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            ' This row reuses number 10, and a row below reuses 12, so the number column is
            ' not a unique key. A filter on number 10 returns two rows, and no primary key is
            ' set that would reject the duplicate.
            dr(StringLookup.GetString(-53297654)) = 10
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53300142)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305605)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 11
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53300201)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306063)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 12
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53300111)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306005)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 12
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53300068)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305918)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 13
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53300026)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306342)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 14
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298352)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53305760)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 15
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299999)
            ' Rows 15, 16 and 17 share one third-column key, and rows 19 and 20 share another.
            ' Grouping or filtering on the third column returns those rows together.
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306260)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 16
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298417)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306260)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 17
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298391)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306260)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 18
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298219)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53306174)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 19
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298187)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312745)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 20
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298665)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312745)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 21
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298640)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312675)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 22
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298311)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312607)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 23
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298260)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312525)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 24
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298595)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312954)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 25
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298563)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312888)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 26
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298543)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312841)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 27
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298503)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53312785)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 28
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298464)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313202)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 29
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298861)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313171)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 30
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298916)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313098)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 31
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298938)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313033)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 32
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298896)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313510)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 33
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298830)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313441)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 34
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298796)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313384)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 35
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298764)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53313314)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 36
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298743)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311744)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 37
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298705)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311658)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 38
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299199)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311583)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 39
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299167)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311986)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 40
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299129)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311964)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 41
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299101)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311932)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 42
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299060)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311890)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 43
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53299030)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311841)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 44
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298996)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53311808)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 45
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53298954)
            ' From row 45 through row 52, each row passes one key to both the second and third
            ' columns, so the two cells hold identical text. The rows before them use different
            ' keys for those columns.
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53298954)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 46
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297398)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297398)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 47
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297333)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297333)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 48
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297292)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297292)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 49
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297249)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297249)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 50
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297363)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297363)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 51
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297223)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297223)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            dt.Rows.Add(dr)
            dr = dt.NewRow()
            dr(StringLookup.GetString(-53297654)) = 52
            dr(StringLookup.GetString(-53297645)) = StringLookup.GetString(-53297170)
            dr(StringLookup.GetString(-53297628)) = StringLookup.GetString(-53297170)
            dr(StringLookup.GetString(-53297614)) = String.Empty
            ' Row 52 is the last and highest number. No row sits between it and the point where
            ' the table is handed to result.
            dt.Rows.Add(dr)


            result = dt
        Catch ex As Exception
            ' The dialog text joins a looked-up prefix, the name of the method where the exception
            ' was raised (from TargetSite), a looked-up separator, and the exception message. It
            ' uses a looked-up caption, an OK button and the error icon. MessageBox.Show blocks
            ' until the user closes it. The exception is not rethrown, so the caller learns of the
            ' failure only through the Nothing return.
            MessageBox.Show(StringLookup.GetString(-53311757) & ex.TargetSite.Name & StringLookup.GetString(-53312210) & ex.Message, StringLookup.GetString(-53300406), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Returns Nothing whenever any step inside the Try throws, because result is set only
        ' after the last row has been added. Callers never get a partly filled table, so they
        ' must check for Nothing before reading rows.
        Return result

    End Function

End Class
