' Stand-in for the host's document viewer (DocumentViewer.exe), started by xBook's
' LaunchExternalTool as "DocumentViewer.exe login,password,path": it shows the document it is given.
Module DocumentViewer

    Sub Main()
        Dim partes As String() = Microsoft.VisualBasic.Command().Split(","c)
        Dim documento As String = If(partes.Length > 2, partes(2).Trim, String.Empty)
        Dim texto As String = If(IO.File.Exists(documento), IO.File.ReadAllText(documento), "No se encontro el archivo " & documento)
        Dim visor As New Form With {.Text = String.Format("{0} - {1}", documento, partes(0)), .Width = 800, .Height = 600}
        visor.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = texto})
        Application.Run(visor)
    End Sub

End Module
